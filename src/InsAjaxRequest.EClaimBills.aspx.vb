' Renders insurance e-claim data as HTML fragments for AJAX callers: resubmitted bills, submitted
' claim bills, resubmitted remittance files, and scheme and organisation suggestion lists. Each
' routine parses its date range or search word, fetches a DataTable from a business-layer object,
' and builds markup in a StringBuilder. It then sends that markup with a single Response.Write at
' the end of its Try block. An exception is logged through GenFunction and swallowed, so a failed
' request writes nothing rather than a half-built table. Values interpolated into markup pass
' through HtmlEncode, and values placed inside javascript: links pass through JsArg.
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Script.Serialization
Imports System.IO
Imports System.Data.SqlClient
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls


Partial Public Class InsAjaxRequest
    Inherits System.Web.UI.Page

#Region "ReSubmitted"

    ''' <summary>
    ''' Writes a table of resubmitted e-claim bills for a day/month/year date range, optionally
    ''' narrowed by company and TPA codes. Empty strings for those codes are passed through to
    ''' GetReSubmissionEclaim unchanged.
    ''' </summary>
    Private Sub EC_HoldedResubmittedBills(ByVal fdte As String, ByVal tdte As String, Optional ByVal company As String = "", Optional ByVal tpa As String = "")
        ' Created outside the Try so the Catch block can still use it to log the failure.
        Dim oGenFunction As New GenFunction
        Try
            Dim dtResubmissn As New DataTable()
            Dim oInsuranceBLL As New InsuranceBLL
            Dim body_int As New System.Text.StringBuilder
            Dim dFrom As DateTime
            Dim row As DataRow
            ' Serial number shown in the first column. It also counts the rows written, so zero
            ' means the query returned nothing.
            Dim intrw As Int32 = 0
            Dim dTo As DateTime

            ' A from-date that does not parse as dd/MM/yyyy falls back to today, and an
            ' unparseable to-date falls back to the from-date.
            If oGenFunction.ConvertToDate(fdte, dFrom, "dd/MM/yyyy") = False Then
                dFrom = DateTime.Today
            End If

            If Not oGenFunction.ConvertToDate(tdte, dTo, "dd/MM/yyyy") Then
                dTo = dFrom
            End If
            oGenFunction.ConvertToDate(fdte, dFrom, "dd/MM/yyyy")
            oGenFunction.ConvertToDate(tdte, dTo, "dd/MM/yyyy")
            dtResubmissn = oInsuranceBLL.GetReSubmissionEclaim(dFrom, dTo, company, tpa)

            ' The outer wrapper and the fixed-height scroll box keep long result sets inside the
            ' dashboard panel instead of stretching the page.
            body_int.AppendLine("<div id='DivDashBoardOP' style='Height:85%;width:98%;margin-top: -1%' class='LGShadow LGBorder' >")
            body_int.AppendLine("   	<div id='DivRight1' class='Sidetab' style='display:none'   >Summary Information</div>")
            body_int.AppendLine("   	<div id='DivEclaimUpload'   >")
            body_int.AppendLine("  <div style='overflow:auto;height: 539px;'>")
            body_int.AppendLine("  <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblHoldedDetails'>  ")
            body_int.AppendLine("     <tbody>")
            body_int.AppendLine("      <tr style='font-weight:bold;background-color: rgb(221, 221, 221);font-size:large'> ")
            body_int.AppendLine("        <td><b>SI#</b></td>  ")
            body_int.AppendLine("        <td><b>Company</b></td>")
            body_int.AppendLine("        <td><b>Sub Group</b></td>")
            body_int.AppendLine("        <td><b>Patient No</b></td>")
            body_int.AppendLine("        <td><b>Invoice No</b></td>")
            body_int.AppendLine("        <td><b>Invoice Date</b></td>")
            body_int.AppendLine("        <td align='right'><b>Amount</b></td>")
            body_int.AppendLine("      </tr>                ")
            Dim sdte As String
            ' Select() with no filter returns every row as an array, in table order.
            For Each row In dtResubmissn.Select
                ' Incremented before use, so numbering starts at 1 for the first data row.
                intrw = intrw + 1
                body_int.AppendLine("<tr>")
                body_int.AppendLine("<td>" & intrw & "</td>")
                body_int.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(row("COMPANY"))) & "</td>")
                body_int.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(row("SUBGROUP"))) & "</td>")
                body_int.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(row("PTNO"))) & "</td>")
                body_int.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(row("INVNO"))) & "</td>")
                ' Invoice dates are formatted through GenFunction rather than HTML-encoded, since
                ' the output is a generated date string rather than raw column text.
                sdte = oGenFunction.GetDateString(row("INVDATE"), "dd/MM/yyyy")
                body_int.AppendLine("<td>" & sdte & "</td>")
                ' CDbl then FormatNumber with two decimals, so an amount of 1234.5 renders as
                ' 1,234.50 under the current culture's separators.
                body_int.AppendLine("<td align='right'>" & FormatNumber(CDbl(row("AMT")), 2) & "</td>")
                body_int.AppendLine("</tr>")
            Next
            ' Without this placeholder row the table would show only its header when no bills
            ' match.
            If intrw = 0 Then
                body_int.AppendLine("<tr style='cursor:default'>")
                body_int.AppendLine("<td colspan='5' style='text-align:left'>No Data Found !</td>")
                body_int.AppendLine("</tr>")
            End If

            body_int.AppendLine("        </tbody></table>")
            body_int.AppendLine(" </div>")
            body_int.AppendLine(" </div>")
            body_int.AppendLine(" </div>")
            body_int.AppendLine(" </div>")
            ' The fragment is written in one call only after every row is built, so the caller
            ' receives either the complete table or, on an exception, nothing.
            Response.Write(body_int.ToString)

        Catch ex As Exception
            ' Logs the method name, the exception message and the requested raw URL; the exception
            ' is not rethrown, so the AJAX caller sees an empty response.
            oGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
        End Try
    End Sub

#End Region

#Region "Bill Details"
    ''' <summary>
    ''' Writes a table of submitted claim files for a day/month/year range, one row per submission
    ''' with its customer, company, numbers, bill count, amount and date.
    ''' </summary>
    Private Sub INS_GetClaimBills(ByVal fdte As String, ByVal tdte As String)
        Dim oGenFunction As New GenFunction
        Try
            Dim dtSub As New DataTable()
            Dim oInsuranceBLL As New InsuranceBLL
            Dim body_int As New System.Text.StringBuilder
            Dim dFrom As DateTime
            Dim row As DataRow
            Dim intrw As Int32 = 0
            Dim dTo As DateTime

            ' Same fallback as the other date-range routines: today for a bad from-date, the
            ' from-date for a bad to-date.
            If oGenFunction.ConvertToDate(fdte, dFrom, "dd/MM/yyyy") = False Then
                dFrom = DateTime.Today
            End If

            If Not oGenFunction.ConvertToDate(tdte, dTo, "dd/MM/yyyy") Then
                dTo = dFrom
            End If
            oGenFunction.ConvertToDate(fdte, dFrom, "dd/MM/yyyy")
            oGenFunction.ConvertToDate(tdte, dTo, "dd/MM/yyyy")

            ' GetSubmFilesDetails receives only the date range; this view takes no company or TPA
            ' filter.
            dtSub = oInsuranceBLL.GetSubmFilesDetails(dFrom, dTo)


            body_int.AppendLine("<div id='DivDashBoardOP' style='Height:75%;width:99%;margin-top: -3%;margin-left: 3%;' class='LGShadow LGBorder' >")
            body_int.AppendLine("   	<div id='DivRight1' class='Sidetab' style='display:none'   >Summary Information</div>")
            body_int.AppendLine("   	<div id='DivEclaimUpload'   >")
            body_int.AppendLine("  <div style='overflow:auto;height: 539px;'>")
            body_int.AppendLine("  <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblRADetails'>  ")
            body_int.AppendLine("     <tbody>")
            body_int.AppendLine("      <tr style='font-weight:bold;background-color: rgb(221, 221, 221);font-size:large'> ")
            body_int.AppendLine("        <td align='center'><b>SI#</b></td>  ")
            body_int.AppendLine("        <td><b>Customer Name</b></td>")
            body_int.AppendLine("        <td><b>Company</b></td>")
            body_int.AppendLine("        <td align='right' style='width:5%'><b>Submission No</b></td>")
            ' The blank &nbsp; header cells are spacers, and each data row writes a matching empty
            ' cell so columns stay aligned.
            body_int.AppendLine("        <td>&nbsp;&nbsp;</td>")
            body_int.AppendLine("        <td align='right' style='width:5%'><b>Unique No</b></td>")
            body_int.AppendLine("        <td>&nbsp;&nbsp;</td>")
            body_int.AppendLine("        <td align='right' style='width:5%'><b>Bill Count</b></td>")
            body_int.AppendLine("        <td>&nbsp;&nbsp;</td>")
            body_int.AppendLine("        <td align='right' style='width:5%'><b>Submitted Amount</b></td>")
            body_int.AppendLine("        <td align='right' style='padding-right: 1%;width:14%;'><b> Submitted Date</b></td>")

            body_int.AppendLine("      </tr>                ")
            Dim sdte As String

            For Each row In dtSub.Select
                intrw = intrw + 1

                body_int.AppendLine("<tr>")
                body_int.AppendLine("<td align='center' style='width: 2%;'>" & intrw & "</td>")
                ' Names are converted to proper case before encoding, so "ACME INSURANCE" displays
                ' as "Acme Insurance".
                body_int.AppendLine("<td>" & HttpUtility.HtmlEncode(StrConv(row("CUSTOMERNAME"), VbStrConv.ProperCase)) & "</td>")
                body_int.AppendLine("<td>" & HttpUtility.HtmlEncode(StrConv(row("COMPANY"), VbStrConv.ProperCase)) & "</td>")
                body_int.AppendLine("<td align='right' >" & HttpUtility.HtmlEncode(Convert.ToString(row("SUBNO"))) & "</td>")
                body_int.AppendLine("<td></td>")
                ' The dhpono column is shown under the Unique No heading.
                body_int.AppendLine("<td align='right' >" & HttpUtility.HtmlEncode(Convert.ToString(row("dhpono"))) & "</td>")
                body_int.AppendLine("<td></td>")
                body_int.AppendLine("<td align='right'>" & HttpUtility.HtmlEncode(Convert.ToString(row("BILLCOUNT"))) & "</td>")
                body_int.AppendLine("<td></td>")
                body_int.AppendLine("<td align='right' style='width: 5%;'>" & FormatNumber(CDbl(row("SUBAMT")), 2) & "</td>")
                ' A missing submission date still emits an empty cell, keeping every row at the
                ' header's column count.
                If Not IsDBNull(row("SDATE")) Then
                    sdte = oGenFunction.GetDateString(row("SDATE"), "dd/MM/yyyy")
                    body_int.AppendLine("<td align='right' style='padding-right: 3%;width:7%;'>" & sdte & "</td>")
                Else
                    body_int.AppendLine("<td align='right' style='padding-right: 3%;width:7%;'></td>")
                End If

                body_int.AppendLine("</tr>")
            Next

            If intrw = 0 Then
                body_int.AppendLine("<tr style='cursor:default'>")
                body_int.AppendLine("<td colspan='8' style='text-align:left'>No Data Found !</td>")
                body_int.AppendLine("</tr>")
            End If

            body_int.AppendLine("        </tbody></table>")
            body_int.AppendLine(" </div>")
            body_int.AppendLine(" </div>")
            body_int.AppendLine(" </div>")
            body_int.AppendLine(" </div>")
            Response.Write(body_int.ToString)

        Catch ex As Exception
            oGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
        End Try
    End Sub
#End Region


    ''' <summary>
    ''' Writes a table of remittance files uploaded in a day/month/year range, keeping only rows
    ''' whose FSTATUS is '1'.
    ''' </summary>
    Private Sub INS_GetClaimFiles(ByVal fdte As String, ByVal tdte As String)
        Dim oGenFunction As New GenFunction
        Dim body_int As New System.Text.StringBuilder
        Dim intrw As Integer = 0
        Dim dFrom As DateTime
        Dim dTo As DateTime
        Dim oInsuranceBLL As New InsuranceBLL
        ' Starts as an empty table, so if the filter below matches nothing the loop runs zero
        ' times and the no-data row is written.
        Dim dtFiles As New DataTable()
        Try
            Dim dtSearchResult As New DataTable()

            If oGenFunction.ConvertToDate(fdte, dFrom, "dd/MM/yyyy") = False Then
                dFrom = DateTime.Today
            End If
            If Not oGenFunction.ConvertToDate(tdte, dTo, "dd/MM/yyyy") Then
                dTo = dFrom
            End If
            oGenFunction.ConvertToDate(fdte, dFrom, "dd/MM/yyyy")
            oGenFunction.ConvertToDate(tdte, dTo, "dd/MM/yyyy")

            dtSearchResult = oInsuranceBLL.GetFileuploadedDetailsEcliam(dFrom, dTo)
            ' The filter is applied in memory to the table returned for the date range, not in the
            ' query.
            Dim fileRows As DataRow() = dtSearchResult.Select("FSTATUS='1'")
            ' CopyToDataTable throws on an empty row array, so the copy is made only when at least
            ' one row matched.
            If fileRows.Length > 0 Then
                dtFiles = fileRows.CopyToDataTable()
            End If
            body_int.AppendLine("   	<div id='DivEclaimUpload' style='width:99%;margin-top: -3%;margin-left: 3%;height:75%; ' class='LGShadow LGBorder' >")
            body_int.AppendLine("  <div style='overflow:auto;height: 539px;'>")
            body_int.AppendLine("  <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable dataTable ' id='tblRfilesDetails' style='overflow:auto;'>  ")
            body_int.AppendLine("     <tbody>")
            body_int.AppendLine("      <tr style='font-weight:bold;background-color: rgb(221, 221, 221);font-size:large'> ")
            body_int.AppendLine("        <td align='center'><b>SI#</b></td>  ")
            body_int.AppendLine("        <td style='padding-left: 1%;'><b>ReSubmission Date</b></td>")
            body_int.AppendLine("        <td align='right'><b>Rem No</b></td>")
            body_int.AppendLine("        <td>&nbsp;&nbsp;</td>")
            body_int.AppendLine("        <td><b>File Name</b></td>")
            body_int.AppendLine("        <td align='right'><b>RA Amt</b></td>")
            body_int.AppendLine("        <td align='right'><b>Paid Amt</b></td>")
            body_int.AppendLine("        <td align='right'><b>Rejected Amt</b></td>")
            body_int.AppendLine("        <td>&nbsp;&nbsp;</td>")
            body_int.AppendLine("        <td style='width:5%'><b>Status</b></td>")
            body_int.AppendLine("      </tr>                ")
            Dim row As DataRow
            For Each row In dtFiles.Select
                intrw = intrw + 1
                body_int.AppendLine("<tr>")
                body_int.AppendLine("<td align='center' style='width: 2%;'>" & intrw & "</td>")
                Dim strDate = oGenFunction.GetDateString(row("RESUBDATE"), "dd/MM/yyyy")
                body_int.AppendLine("<td style='padding-left: 1%;'>" & strDate & "</td>")
                body_int.AppendLine("<td align='right'>" & HttpUtility.HtmlEncode(Convert.ToString(row("rem_no"))) & "</td>")
                body_int.AppendLine("<td></td>")
                body_int.AppendLine("<td >" & HttpUtility.HtmlEncode(Convert.ToString(row("FILENAME"))) & "</td>")
                body_int.AppendLine("<td align='right'>" & FormatNumber(CDbl(row("NETAMT")), 2) & "</td>")
                ' A paid amount equal to zero is written as the literal 0.0 instead of going
                ' through FormatNumber, which would give 0.00.
                If row("PAIDAMT") = 0 Then
                    body_int.AppendLine("<td align='right'>0.0</td>")
                Else
                    body_int.AppendLine("<td align='right'>" & FormatNumber(CDbl(row("PAIDAMT")), 2) & "</td>")
                End If
                body_int.AppendLine("<td align='right'>" & FormatNumber(CDbl(row("REJ")), 2) & "</td>")
                body_int.AppendLine("<td></td>")
                ' Every row reaching this loop passed the FSTATUS '1' filter, so each row is
                ' labelled ReSubmitted.
                body_int.AppendLine("<td style='padding-right: 2%;'>ReSubmitted</td>")
                body_int.AppendLine("</tr>")

            Next
            If intrw = 0 Then
                body_int.AppendLine("<tr style='cursor:default'>")
                body_int.AppendLine("<td colspan='9' style='text-align:left'>No Data Found !</td>")
                body_int.AppendLine("</tr>")
            End If

            body_int.AppendLine("        </tbody></table>")
            body_int.AppendLine(" </div>")
            body_int.AppendLine(" </div>")
            ' This layout has one wrapper div fewer than the bill tables, so only two closing div
            ' tags follow the table.
            Response.Write(body_int.ToString)
        Catch ex As Exception
            oGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
        End Try
    End Sub


    ''' <summary>
    ''' Writes a suggestion list of schemes matching sWord; each entry calls InsertScheme in the
    ''' page's script with the scheme's code and name.
    ''' </summary>
    Private Sub INS_SchemeList(ByVal sWord As String, ByVal Topup As String)
        Dim oGenFunction As New GenFunction
        Dim oSettingsBLL As New SettingsBLL
        Dim dt As New DataTable

        Dim strWriter As New System.Text.StringBuilder
        Try
            dt = oSettingsBLL.GetScheme(sWord)
            ' The list tags are written only when rows exist, so a search with no matches produces
            ' an empty response rather than an empty list.
            If dt.Rows.Count > 0 Then
                strWriter.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In dt.Rows
                ' Code and name go through JsArg because they sit inside a javascript: href, while
                ' the visible link text comes from HighlightMatch on the raw name.
                strWriter.AppendLine("<li><a href=""javascript:InsertScheme('" & JsArg(dr("SCHEMECODE")) & "','" & JsArg(dr("SCHEMENAME")) & "');"">" & HighlightMatch(dr("SCHEMENAME").ToString(), sWord) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                strWriter.AppendLine("</Ul>")
            End If
            Response.Write(strWriter.ToString)
        Catch ex As Exception
            oGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Writes a suggestion list of insurance organisations matching sWord; each entry calls
    ''' InsertinOrganisation in the page's script with the organisation's code and name.
    ''' </summary>
    Private Sub INS_inOrganisationList(ByVal sWord As String, ByVal Topup As String)
        Dim oGenFunction As New GenFunction
        Dim oSettingsBLL As New SettingsBLL
        Dim dt As New DataTable

        Dim strWriter As New System.Text.StringBuilder
        Try
            dt = oSettingsBLL.GetInsuranceOrganisation(sWord)
            If dt.Rows.Count > 0 Then
                strWriter.AppendLine("<Ul>")
            End If
            For Each dr As DataRow In dt.Rows
                ' Organisation fields get the same JsArg encoding as scheme fields, because both
                ' end up as quoted arguments inside an href attribute.
                strWriter.AppendLine("<li><a href=""javascript:InsertinOrganisation('" & JsArg(dr("ORGANISATIONCODE")) & "','" & JsArg(dr("ORGANISATION")) & "');"">" & HighlightMatch(dr("ORGANISATION").ToString(), sWord) & "</a></li>")
            Next
            If dt.Rows.Count > 0 Then
                strWriter.AppendLine("</Ul>")
            End If
            Response.Write(strWriter.ToString)
        Catch ex As Exception
            oGenFunction.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Turns a database value into text that can sit inside a single-quoted JavaScript string
    ''' within a double-quoted href. Convert.ToString turns Nothing or DBNull into an empty string
    ''' first.
    ''' </summary>
    Private Shared Function JsArg(ByVal value As Object) As String
        Return HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Convert.ToString(value)).Replace("%", "\u0025"))
    End Function

End Class
