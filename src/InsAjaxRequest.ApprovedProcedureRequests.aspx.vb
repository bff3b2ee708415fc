' Builds an HTML table of completed procedure requests for a date range and writes it straight
' into the page response. The range comes from day-first date strings and falls back to today when
' they are empty or do not parse. Rows come from InsuranceBLL as a DataTable, and each record
' becomes one table row of encoded cells with identifiers kept in data attributes. When there are
' no rows, a placeholder message row is shown instead. Any exception is logged through
' GenFunction, and no markup reaches the response.
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Script.Serialization
Imports System.Collections.Generic

Imports Microsoft.VisualBasic
Imports System
Imports System.Web
Imports System.IO
Imports System.Text
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.HttpUtility
Imports System.Web.UI.HtmlTextWriter

Imports System.Security
Imports System.Xml.Serialization

Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Domain.CareerQ
Imports Cylaza.Mediware.CAS.Domain.GenericType
Imports Cylaza.Mediware.CAS.Domain.GenericBinder
Imports Cylaza.Mediware.CAS.Domain.CareerQ.CareerQModule
Imports Cylaza.Mediware.CAS.Core.CAS_Appointment
Imports Cylaza.Mediware.CAS.Core.Doctor
Imports Cylaza.Mediware.CAS.Core.Reference
Imports Cylaza.Mediware.CAS.Core.CylazaSession

Imports System.Web.Services.Protocols
Imports System.Security.Cryptography


Partial Public Class InsAjaxRequest
    Inherits System.Web.UI.Page


#Region " INS - Aproved Procedure Request "

    Private Sub INS_ApprovedProRequests(fromDate As String, todate As String, Optional Status As String = "All", Optional Insurance As String = "All", Optional tpa As String = "All")

        Dim objgen As New GenFunction
        Dim InsBll As New InsuranceBLL
        Dim strHTML As New StringBuilder()
        Dim dr As DataRow
        Dim Age As String
        Dim Rowcolr As String = ""
        Dim ProCnt As Integer = 0
        Dim ADate As Date
        Dim LDate As Date
        Try
            Dim Claimdt As New System.Data.DataTable
            ' An empty or unparseable start date falls back to today, so the query always has a
            ' start.
            If fromDate = "" Then
                ADate = DateTime.Today
            Else

                If Not (objgen.ConvertToDate(fromDate, ADate, "dd/MM/yyyy")) Then
                    ADate = DateTime.Today
                End If
            End If

            ' The end date defaults to the start date, so an empty or unparseable end gives a
            ' single-day range; for example, both strings empty gives today to today.
            If todate = "" Then
                LDate = ADate
            Else
                If Not (objgen.ConvertToDate(todate, LDate, "dd/MM/yyyy")) Then
                    LDate = ADate
                End If
            End If

            ' Every column read in the loop below must exist in the returned table; a missing
            ' column makes the indexer throw, which lands in the Catch block.
            Claimdt = InsBll.GetProcedureRequests(ADate, LDate, "Completed", "Comp", "", "", "", "", "ALL")



            ' The header declares ten columns, and each row appends exactly ten cells, so the two
            ' must be changed together.
            strHTML.AppendLine("<div id='DivDashBoardOP' class='LGBorder' style='height: 470px;width:100%;margin: 0px;box-sizing:border-box'>")
            strHTML.AppendLine("   <h1 style='margin:1px;'>" & "Completed Procedure Request List" & "</h1>")
            strHTML.AppendLine("   	<div id='DivOutPatListPending' style='height:430px;overflow:hidden;   width:100%;padding-top:0%' >")
            strHTML.AppendLine("    <table id=""tblOpWaiting"" width='100%'  border='0' cellspacing='0' cellpadding='0' class='CommonTable'>")
            strHTML.AppendLine("    <thead>")
            strHTML.AppendLine("      <tr>")
            strHTML.AppendLine("        <th align='center'>" & "Sl#" & "</th>")
            strHTML.AppendLine("        <th>" & "Policy/Card No" & "</th>")

            strHTML.AppendLine("        <th>" & "Patient ID" & "</th>")
            strHTML.AppendLine("        <th>" & "Patient Name" & "</th>")
            strHTML.AppendLine("        <th>" & "Age/Gender" & "</th>")
            strHTML.AppendLine("        <th>" & "Type" & "</th>")
            strHTML.AppendLine("        <th>" & "Doctor Name" & "</th>")
            strHTML.AppendLine("        <th>" & "Completed Date " & "</th>")
            strHTML.AppendLine("        <th>" & "Priority" & "</th>")
            strHTML.AppendLine("        <th></th>")


            strHTML.AppendLine("      </tr>")
            strHTML.AppendLine("     </thead>")
            strHTML.AppendLine("     <tbody >")
            ProCnt = 0
            ' ProCnt is both the one-based serial number shown in the first cell and the emptiness
            ' test after the loop.
            For Each dr In Claimdt.Rows
                ProCnt = ProCnt + 1
                strHTML.AppendLine("<tr>")
                strHTML.AppendLine("<td align='left' style='padding-left: 7px;'>" & ProCnt & "</td>")
                ' A null policy still emits an empty cell, which keeps the columns aligned with
                ' the header.
                If Not IsDBNull(dr("INS_POLICYNO")) Then
                    strHTML.AppendLine("<td>" & "" & HttpUtility.HtmlEncode(Convert.ToString(dr("INS_POLICYNO"))) & "</td>")
                Else
                    strHTML.AppendLine("<td>" & "" & "</td>")
                End If

                strHTML.AppendLine("<td>" & "" & HttpUtility.HtmlEncode(Convert.ToString(dr("PatientNo"))) & "</td>")

                strHTML.AppendLine("<td style='font-weight:bold;vertical-align:middle;text-overflow: ellipsis;max-width: 100px;' class='PInfoTd' valign='middle'>")
                ' Dots are stripped from the salutation before ". " is appended, so "Mr." and "Mr"
                ' both render as "Mr. ". An attachment icon is added for each of sfilepath and
                ' apprfilepath that is not null.
                strHTML.AppendLine("" & HttpUtility.HtmlEncode(dr("SalDesc").ToString().Replace(".", "")) & ". " & HttpUtility.HtmlEncode(Convert.ToString(dr("PatientName"))) & "" & IIf(IsDBNull(dr("sfilepath")), "", "  <img title='Claim Form Attached' src='../img/Attach.png' style='width:16px;' id='img_PatientAttachement' />") & "" & IIf(IsDBNull(dr("apprfilepath")), "", "  <img title='Approved Files' src='../img/attach_grey.png' style='width:16px;' id='img_PatientAttachement' />") & "</td>")


                ' Age is declared outside the loop and is only appended to when the year part is
                ' missing or zero, so this reset keeps the previous row's text from leaking in.
                ' For example, YearAge 2, MonthAge 0 and DayAge 5 give "2Y 5D" with each number in
                ' an orange span; zero or null parts are omitted.
                Age = ""
                'Age
                If Not IsDBNull(dr("YearAge")) Then
                    If (dr("YearAge") > 0) Then
                        Age = "<span style='color:orangered;'>" & dr("YearAge") & "</span>" & "Y "
                    End If
                End If
                If Not IsDBNull(dr("MonthAge")) Then
                    If (dr("MonthAge") > 0) Then
                        Age = Age & "<span style='color:orangered;'>" & dr("MonthAge") & "</span>" & "M "
                    End If
                End If
                If Not IsDBNull(dr("DayAge")) Then
                    If (dr("DayAge") > 0) Then
                        Age = Age & "<span style='color:orangered;'>" & dr("DayAge") & "</span>" & "D"
                    End If
                End If


                ' Age already holds markup, so it is not encoded; GetGender's result is inserted
                ' as it is returned.
                strHTML.AppendLine("<td>" & Age & " / " & GetGender(dr("Sex")) & "</td>")

                ' Type is shown upper-cased, so "op" renders as "OP".
                If Not IsDBNull(dr("IPOP")) Then
                    strHTML.AppendLine("<td>" & HttpUtility.HtmlEncode(StrConv(dr("IPOP"), vbUpperCase)) & "</td>")
                Else
                    strHTML.AppendLine("<td>" & "" & "</td>")
                End If

                If Not IsDBNull(dr("DOC_NAME")) Then
                    strHTML.AppendLine("<td>" & HttpUtility.HtmlEncode(StrConv(dr("DOC_NAME"), vbProperCase)) & "</td>")
                Else
                    strHTML.AppendLine("<td>" & "" & "</td>")
                End If

                If Not IsDBNull(dr("INS_DATE")) Then
                    ' The date passes through StrConv, so it is rendered from its string form
                    ' rather than formatted as a date.
                    strHTML.AppendLine("<td>" & HttpUtility.HtmlEncode(StrConv(dr("INS_DATE"), vbProperCase)) & "</td>")
                Else
                    strHTML.AppendLine("<td>" & "" & "</td>")
                End If

                Rowcolr = ""


                ' Only "H" and "L" map to a label; any other or null priority gives a narrow empty
                ' cell, so the column count stays at ten.
                If Not IsDBNull(dr("INS_PRIORITY")) Then
                    If dr("INS_PRIORITY") = "H" Then
                        strHTML.AppendLine("<td>" & ("High") & "</td>")
                    ElseIf dr("INS_PRIORITY") = "L" Then
                        strHTML.AppendLine("<td>" & ("Low") & "</td>")
                    Else
                        strHTML.AppendLine("<td style='width:5px'></td>")
                    End If
                Else
                    strHTML.AppendLine("<td style='width:5px'></td>")
                End If
                ' Patient number, INC_SLNO and INC_CLOSE are attribute-encoded into data
                ' attributes on a hidden tenth cell, so each row carries its identifiers without
                ' displaying them.
                Rowcolr = "data-ptno='" & HttpUtility.HtmlAttributeEncode(Convert.ToString(dr("PatientNo"))) & "' "
                Rowcolr = Rowcolr & "data-Slno='" & HttpUtility.HtmlAttributeEncode(Convert.ToString(dr("INC_SLNO"))) & "' "
                Rowcolr = Rowcolr & "data-screen='" & HttpUtility.HtmlAttributeEncode(Convert.ToString(dr("INC_CLOSE"))) & "' "


                strHTML.AppendLine("<td class='PLink' " & Rowcolr & " style='width:5px;display:none'></td>")
                ' Rowcolr is cleared after use so no attributes carry over into the next row.
                Rowcolr = ""


                strHTML.AppendLine("</tr>")
            Next

            ' Without this placeholder row the table body would be empty; colspan 20 is wide
            ' enough to span all ten columns.
            If ProCnt = 0 Then
                strHTML.AppendLine("<tr>")
                strHTML.AppendLine("<td colspan='20' style='text-align:center'>No Procedure Requests !</td>")
                strHTML.AppendLine("</tr>")
            End If
            strHTML.AppendLine("        </tbody></table>")
            strHTML.AppendLine("    </div>")


            strHTML.AppendLine("    </div>")
            ' The markup is written in one call only after it is fully built, so an exception
            ' anywhere above leaves this method's output empty rather than a half-built table.
            Response.Write(strHTML.ToString())

        Catch ex As Exception
            ' The exception is logged with the method name and the raw request URL and then
            ' swallowed, so the caller receives no error response.
            objgen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub

#End Region
End Class
