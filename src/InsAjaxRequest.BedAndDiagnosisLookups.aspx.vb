' Builds HTML fragments for lookup requests and writes them straight into the page response:
' insurance names, bed numbers by search text or by patient, and a patient's diagnosis table. Each
' lookup method creates an InsuranceBLL, fetches a DataTable, builds the markup in a StringBuilder
' and writes it with one Response.Write at the end. If anything throws, the exception is logged
' with the method name and raw URL and is not rethrown, so the client receives no markup. List
' items call the client functions InsertInsuranceName or InsertBed, and their arguments pass
' through JsArg.
Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Web
Imports System.Web.HttpContext
Imports System.Reflection.MethodBase
Imports System.Web.UI
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions

Partial Public Class InsAjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Values are placed inside a quoted JavaScript string within an HTML onclick attribute. The
    ''' browser decodes the attribute first and then parses the script, so JavaScript encoding must
    ''' be applied inside and attribute encoding outside. Reversing the order would let quotes or
    ''' ampersands break out of either layer.
    ''' </summary>
    Private Shared Function JsArg(ByVal value As String) As String
        Return HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(value))
    End Function

    ''' <summary>
    ''' Writes an unordered list of insurance matches; an empty result writes an empty string.
    ''' </summary>
    Private Sub INS_GetInsList(ByVal sWord As String)

        Dim dt1 As New DataTable
        Dim oInsuranceBLL As InsuranceBLL
        Dim sbInsName As New Text.StringBuilder
        oInsuranceBLL = New InsuranceBLL

        Try

            ' The search word is uppercased for the lookup only; the unchanged sWord is what
            ' HighlightMatch receives below.
            dt1 = oInsuranceBLL.GetInsuranceName(StrConv(sWord, VbStrConv.Uppercase))

            If dt1.Rows.Count > 0 And Not IsNothing(dt1) Then
                sbInsName.AppendLine("<Ul>")
            End If
            For Each _drow As DataRow In dt1.Rows
                ' The visible description is passed as the first client argument and in_code as
                ' the second, so a click can fill in both name and code.
                sbInsName.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertInsuranceName('" & JsArg(_drow("inc_desc").ToString()) & "','" & JsArg(_drow("in_code").ToString()) & "');"">" & HighlightMatch(_drow("inc_desc").ToString(), sWord) & "</a></li>")
            Next

            If dt1.Rows.Count > 0 Then
                sbInsName.AppendLine("</Ul>")
            End If
            Response.Write(sbInsName.ToString())

        Catch ex As Exception
            Dim _GenFx As New GenFunction
            _GenFx.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")

        End Try

    End Sub

    ''' <summary>
    ''' Same list shape as INS_GetInsList, but for beds; the search word goes to GetBedDetails
    ''' unchanged.
    ''' </summary>
    Private Sub INS_GetBedNo(ByVal sWord As String)

        Dim dtBedDetail As New DataTable
        Dim oInsuranceBLL As InsuranceBLL
        Dim BednoName As New Text.StringBuilder
        oInsuranceBLL = New InsuranceBLL

        Try

            dtBedDetail = oInsuranceBLL.GetBedDetails((sWord))

            If dtBedDetail.Rows.Count > 0 And Not IsNothing(dtBedDetail) Then
                BednoName.AppendLine("<Ul>")
            End If
            For Each _drow As DataRow In dtBedDetail.Rows
                ' BDC_NO is both the displayed text and the first argument, and BD_CODE is the
                ' second.
                BednoName.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertBed('" & JsArg(_drow("BDC_NO").ToString()) & "','" & JsArg(_drow("BD_CODE").ToString()) & "');"">" & HighlightMatch(_drow("BDC_NO").ToString(), sWord) & "</a></li>")
            Next

            If dtBedDetail.Rows.Count > 0 Then
                BednoName.AppendLine("</Ul>")
            End If
            Response.Write(BednoName.ToString())

        Catch ex As Exception
            Dim _GenFx As New GenFunction
            _GenFx.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")

        End Try

    End Sub

    ''' <summary>
    ''' Looks beds up by patient number with an empty search word. There is no typed term to
    ''' highlight, so the bed number is rendered through HtmlText instead of HighlightMatch.
    ''' </summary>
    Private Sub INS_GetRespectiveBedNo(ByVal patientNo As String)

        Dim dtBedDetail As New DataTable
        Dim oInsuranceBLL As InsuranceBLL
        Dim BednoName As New Text.StringBuilder
        oInsuranceBLL = New InsuranceBLL

        Try
            dtBedDetail = oInsuranceBLL.GetBedDetails("", patientNo)
            If dtBedDetail.Rows.Count > 0 Then BednoName.AppendLine("<Ul>")
            For Each _drow As DataRow In dtBedDetail.Rows
                BednoName.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertBed('" & JsArg(_drow("BDC_NO").ToString()) & "','" & JsArg(_drow("BD_CODE").ToString()) & "');"">" & HtmlText(_drow("BDC_NO")) & "</a></li>")
            Next
            If dtBedDetail.Rows.Count > 0 Then BednoName.AppendLine("</Ul>")
            Response.Write(BednoName.ToString())
        Catch ex As Exception
            Dim _GenFx As New GenFunction
            _GenFx.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")

        End Try

    End Sub

    ''' <summary>
    ''' Registers script to run in the browser. The flag only decides whether the code is wrapped in
    ''' a jQuery document-ready handler; the final True passed to RegisterClientScriptBlock always
    ''' adds the script element.
    ''' </summary>
    Private Sub RunScript(ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)

        If addScriptTag = True Then
            Script = "$(document).ready(function() {   " & Script & "});"
        End If

        ' ScriptManager ignores a second block registered with the same type and key. The
        ' timestamp plus a random number gives each call its own key, so repeated calls within one
        ' request are not dropped.
        ScriptManager.RegisterClientScriptBlock(Me, Me.GetType, Date.Now.ToString("yyyyMMddHHmmss") & Rnd(1500), Script, True)

    End Sub

    ''' <summary>
    ''' Writes a five-column table: serial number, doctor, diagnosis, ICD code and status. IpNo and
    ''' Ptno default to empty strings when omitted.
    ''' </summary>
    Private Sub INS_GetDiagnosisList(ByVal Docode As String, ByVal Vsc_slno As String, ByVal Pattype As String, Optional ByVal IpNo As String = "", Optional ByVal Ptno As String = "")

        Dim _GenFx As New GenFunction

        Try
            Dim dt1 As New DataTable
            Dim oInsuranceBLL As InsuranceBLL
            Dim sbDiagnosisList As New Text.StringBuilder
            Dim _index As Integer = 0
            oInsuranceBLL = New InsuranceBLL

            dt1 = oInsuranceBLL.GetNSDiagnosisList(Docode, Vsc_slno, Pattype, IpNo, Ptno)
            sbDiagnosisList.AppendLine("<table width='100%' border='0' cellspacing='0' cellpadding='0' class='CommonTable' id='tbldiagnosisList'>  ")
            sbDiagnosisList.AppendLine("    <thead>")
            sbDiagnosisList.AppendLine("      <tr> ")
            sbDiagnosisList.AppendLine("        <th><b>SI#</b></th>  ")
            sbDiagnosisList.AppendLine("        <th><b>Doctor</b></th>")
            sbDiagnosisList.AppendLine("        <th><b>Diagnosis</b></th>")
            sbDiagnosisList.AppendLine("        <th><b>ICD Code</b></th>")
            sbDiagnosisList.AppendLine("        <th><b>Status</b></th>")
            sbDiagnosisList.AppendLine("      </tr>                ")
            sbDiagnosisList.AppendLine("     </thead>              ")
            sbDiagnosisList.AppendLine("     <tbody>")

            ' Select() with no filter returns every row. _index counts them, and that count is
            ' also the serial number shown in the first cell.
            For Each _drow As DataRow In dt1.Select()
                _index = _index + 1
                sbDiagnosisList.AppendLine("<tr>")
                sbDiagnosisList.AppendLine("<td>" & _index & "</td>")
                sbDiagnosisList.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(_drow("DOCNAME"))) & "</td>")
                sbDiagnosisList.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(_drow("DIAGNOSIS"))) & "</td>")
                sbDiagnosisList.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(_drow("ICD_CODE"))) & "</td>")
                ' Status mapping: DBNull gives an empty cell, 1 gives Primary, and any other
                ' value, such as 2 or 0, gives Secondary.
                If IsDBNull(_drow("STATUS")) Then
                    sbDiagnosisList.AppendLine("<td></td>")
                ElseIf _drow("STATUS") = 1 Then
                    sbDiagnosisList.AppendLine("<td>Primary</td>")
                Else
                    sbDiagnosisList.AppendLine("<td>Secondary</td>")
                End If
                sbDiagnosisList.AppendLine("</tr>")
            Next

            ' When no rows were written, one placeholder row is added. Its colspan of 5 matches
            ' the header's five columns.
            If _index = 0 Then
                sbDiagnosisList.AppendLine("<tr style='cursor:default'>")
                sbDiagnosisList.AppendLine("<td colspan='5' style='text-align:left'>No Data Found !</td>")
                sbDiagnosisList.AppendLine("</tr>")
            End If

            sbDiagnosisList.AppendLine("        </tbody></table>")

            Response.Write(sbDiagnosisList.ToString())

        Catch ex As Exception
            _GenFx.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & Current.Request.RawUrl, ex, "", "")

        End Try

    End Sub

End Class
