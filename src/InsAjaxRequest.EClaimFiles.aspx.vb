' Builds HTML fragments for e-claim file reports, held-bill lists and TPA or insurance pick lists,
' and writes each one straight to the page response. Each method follows the same path: it turns
' the incoming text into query values, gets a DataTable from InsuranceBLL, filters it if needed,
' and appends markup to a StringBuilder. Nothing is written until the markup is complete, so a
' failure part way through sends no partial HTML. Exceptions are logged through
' GenFunction.AddToLogFile and are not rethrown, so the client then gets an empty body. Free-text
' values go through HTML encoding and amounts are shown with two decimals.
Imports System.Web.Services
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports System.Reflection
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.Configuration
Imports System.IO
Imports System.Net.Mail
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Data
Imports System.Text.RegularExpressions
Imports System.Text
Partial Class InsAjaxRequest
    Inherits System.Web.UI.Page

#Region "E_claim Reports"
    ''' <summary>
    ''' Lists uploaded e-claim files in a date range whose FSTATUS equals 1. Dates arrive as
    ''' dd/MM/yyyy text. A From date that does not parse becomes today, and a To date that does not
    ''' parse becomes the From date, so both missing gives a one-day range of today.
    ''' </summary>
    Private Sub EC_GetDetailsOfFiles(fdte As String, tdte As String)

        Dim genfun As New GenFunction
        Try
            Dim dt As New DataTable
            Dim dt1 As New DataTable
            Dim InsuDB As New InsuranceBLL
            Dim sb As New StringBuilder
            Dim FromDate As Date
            Dim ToDate As Date
            Dim count As Integer = 0
            Dim dtFD As String
            If genfun.ConvertToDate(fdte, FromDate, "dd/MM/yyyy") = False Then
                FromDate = Date.Today
            End If

            If genfun.ConvertToDate(tdte, ToDate, "dd/MM/yyyy") = False Then
                ToDate = FromDate
            End If
            genfun.ConvertToDate(fdte, FromDate, "dd/MM/yyyy")
            genfun.ConvertToDate(tdte, ToDate, "dd/MM/yyyy")
            dt1 = InsuDB.GetFileuploadedDetailsEcliam(FromDate, ToDate)
            ' DataTable.Select returns an array, and CopyToDataTable throws on an empty sequence,
            ' so it is called only when rows exist. Otherwise dt stays an empty table and the loop
            ' below adds nothing.
            Dim rows As DataRow() = dt1.Select("FSTATUS=1")
            If rows.Length > 0 Then dt = rows.CopyToDataTable()

            sb.AppendLine(" <div id='DivEclaimUpload' style='width:98%;margin-top: -1%' class='LGShadow LGBorder'  >")


            sb.AppendLine("  <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblfilesDetails'>  ")

            sb.AppendLine("     <tbody>")

            sb.AppendLine("      <tr style='font-weight:bold;background-color: rgb(221, 221, 221);'  > ")
            sb.AppendLine("        <td><b>SI#</b></td>  ")
            sb.AppendLine("        <td><b>Submission Date</b></td>")
            sb.AppendLine("        <td><b>Rem No</b></td>")
            sb.AppendLine("        <td><b>File Name</b></td>")
            sb.AppendLine("        <td align='right' ><b>Net Amt</b></td>")
            sb.AppendLine("        <td align='right'><b>Paid Amt</b></td>")
            sb.AppendLine("        <td align='right'><b>Rejected Amt</b></td>")
            sb.AppendLine("        <td>&nbsp;&nbsp;</td>")
            sb.AppendLine("        <td><b>Status</b></td>")
            sb.AppendLine("      </tr>                ")


            ' count is both the serial number shown in the SI# column and the test for the
            ' empty-result row after the loop.
            For Each dr As DataRow In dt.Select()
                count = count + 1
                sb.AppendLine("<tr>")
                ' count is the 1-based position within the filtered rows, not a value stored in
                ' the data.
                sb.AppendLine("<td>" & count & "</td>")

                dtFD = genfun.GetDateString(dr("SUBDATE"), "dd/MM/yyyy")
                sb.AppendLine("<td>" & dtFD & "</td>")
                ' rem_no and FILENAME come from stored data, so they are HTML-encoded before they
                ' are placed in the cell text.
                sb.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(dr("rem_no"))) & "</td>")


                sb.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(dr("FILENAME"))) & "</td>")
                ' CDbl needs a numeric value here. A null amount would throw, jump to the Catch
                ' and suppress the whole table. FormatNumber with 2 gives two decimals in the
                ' current culture's format, so 1234.5 shows as 1,234.50 under en-US.
                sb.AppendLine("<td align='right'>" & FormatNumber(CDbl(dr("NETAMT")), 2) & "</td>")
                sb.AppendLine("<td align='right'>" & FormatNumber(CDbl(dr("PAIDAMT")), 2) & "</td>")
                sb.AppendLine("<td align='right'>" & FormatNumber(CDbl(dr("REJ")), 2) & "</td>")
                ' This empty cell fills the unlabeled spacer column in the header so the Status
                ' cell lines up.
                sb.AppendLine("<td>" & "" & "</td>")

                ' Only rows with FSTATUS=1 reach this loop, so every listed file gets the same
                ' fixed ReSub status text.
                sb.AppendLine("<td>ReSub</td>")
                sb.AppendLine("</tr>")
            Next
            If count = 0 Then
                sb.AppendLine("<tr style='cursor:default'>")
                sb.AppendLine("<td colspan='7' style='text-align:left'>No Data Found !</td>")
                sb.AppendLine("</tr>")
            End If
            sb.AppendLine("        </tbody></table>")
            sb.AppendLine(" </div>")

            ' The fragment is written only after all rows are built, so an exception in any row
            ' means nothing reaches the response.
            Response.Write(sb.ToString())
        Catch ex As Exception
            ' The log entry records the running method name via reflection, the exception message
            ' and the raw request URL. The exception is then swallowed.
            genfun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex)
        End Try
    End Sub
    ''' <summary>
    ''' This is the complement of EC_GetDetailsOfFiles. It reads through GetUploadedFilesEcliam and
    ''' keeps rows whose FSTATUS is anything other than '1'. Date fallbacks are the same: a bad From
    ''' date becomes today and a bad To date becomes the From date.
    ''' </summary>
    Private Sub EC_GetDetailsOfNotAttendedFiles(fdte As String, tdte As String)

        Dim genfun As New GenFunction
        Try
            Dim dt As New DataTable
            Dim dt1 As New DataTable
            Dim InsuDB As New InsuranceBLL
            Dim sb As New StringBuilder
            Dim FromDate As Date
            Dim ToDate As Date
            Dim count As Integer = 0
            Dim dtFD As String
            If genfun.ConvertToDate(fdte, FromDate, "dd/MM/yyyy") = False Then
                FromDate = Date.Today
            End If

            If genfun.ConvertToDate(tdte, ToDate, "dd/MM/yyyy") = False Then
                ToDate = FromDate
            End If
            genfun.ConvertToDate(fdte, FromDate, "dd/MM/yyyy")
            genfun.ConvertToDate(tdte, ToDate, "dd/MM/yyyy")
            dt1 = InsuDB.GetUploadedFilesEcliam(FromDate, ToDate)
            ' The filter compares FSTATUS with the string '1', while the other report compares it
            ' with the number 1. Both are expressions in the DataTable.Select filter syntax.
            Dim rows As DataRow() = dt1.Select("FSTATUS<>'1'")
            ' This guard is needed because CopyToDataTable throws when there are no matching rows.
            If rows.Length > 0 Then dt = rows.CopyToDataTable()

            sb.AppendLine("   " & vbTab & "<div id='DivEclaimUpload' style='width:97%;margin-top: -2%' class='LGShadow LGBorder'   >")


            sb.AppendLine("  <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblfilesDetails'>  ")

            sb.AppendLine("     <tbody>")

            sb.AppendLine("      <tr style='font-weight:bold;background-color: rgb(221, 221, 221);'> ")
            sb.AppendLine("        <td><b>SI#</b></td>  ")
            sb.AppendLine("        <td><b>Submission Date</b></td>")
            ' Rem No is right-aligned and followed by an empty header cell, so each data row must
            ' also emit a blank cell after rem_no to keep the columns aligned.
            sb.AppendLine("        <td align='right'><b>Rem No</b></td>")
            sb.AppendLine("        <td>&nbsp;&nbsp;</td>")
            sb.AppendLine("        <td><b>File Name</b></td>")
            sb.AppendLine("        <td align='right'><b>Submitted Amt</b></td>")
            sb.AppendLine("        <td align='right'><b>Paid Amt</b></td>")
            sb.AppendLine("        <td align='right'><b>Rejected Amt</b></td>")
            sb.AppendLine("        <td>&nbsp;&nbsp;</td>")
            sb.AppendLine("      </tr>                ")


            For Each dr As DataRow In dt.Select()
                count = count + 1
                sb.AppendLine("<tr>")
                sb.AppendLine("<td>" & count & "</td>")

                dtFD = genfun.GetDateString(dr("SUBDATE"), "dd/MM/yyyy")
                sb.AppendLine("<td>" & dtFD & "</td>")
                sb.AppendLine("<td align='right'>" & HttpUtility.HtmlEncode(Convert.ToString(dr("rem_no"))) & "</td>")
                ' This blank cell matches the spacer header column that follows Rem No.
                sb.AppendLine("<td></td>")
                sb.AppendLine("<td >" & HttpUtility.HtmlEncode(Convert.ToString(dr("FILENAME"))) & "</td>")
                ' The header calls this column Submitted Amt, but the value comes from NETAMT.
                sb.AppendLine("<td align='right'>" & FormatNumber(CDbl(dr("NETAMT")), 2) & "</td>")
                sb.AppendLine("<td align='right'>" & FormatNumber(CDbl(dr("PAIDAMT")), 2) & "</td>")
                sb.AppendLine("<td align='right'>" & FormatNumber(CDbl(dr("REJ")), 2) & "</td>")
                sb.AppendLine("<td>" & "" & "</td>")
                sb.AppendLine("</tr>")
            Next
            If count = 0 Then
                sb.AppendLine("<tr style='cursor:default'>")
                sb.AppendLine("<td colspan='7' style='text-align:left'>No Data Found !</td>")
                sb.AppendLine("</tr>")
            End If
            sb.AppendLine("        </tbody></table>")
            sb.AppendLine(" </div>")

            Response.Write(sb.ToString())
        Catch ex As Exception
            genfun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex)
        End Try
    End Sub
    ''' <summary>
    ''' This uses the same source and the same FSTATUS&lt;&gt;'1' filter as
    ''' EC_GetDetailsOfNotAttendedFiles, and adds a REC_COUNT column. ToDate is optional and
    ''' defaults to an empty string. When it does not parse, TDate falls back to FDate and the
    ''' report covers a single day.
    ''' </summary>
    Private Sub EC_GetDetailsOfAttendedFiles(ByVal FromDate As String, Optional ByVal ToDate As String = "")

        Dim genfun As New GenFunction
        Dim InsuDB As New InsuranceBLL
        Dim tabDoctorTab As New DataTable
        Dim sb As New StringBuilder
        Dim count As Integer = 0


        Try

            Dim dt1 As New DataTable
            Dim FDate As Date
            Dim TDate As Date

            If genfun.ConvertToDate(FromDate, FDate, "dd/MM/yyyy") = False Then
                FDate = Date.Today
            End If

            If genfun.ConvertToDate(ToDate, TDate, "dd/MM/yyyy") = False Then
                TDate = FDate
            End If
            genfun.ConvertToDate(FromDate, FDate, "dd/MM/yyyy")
            genfun.ConvertToDate(ToDate, TDate, "dd/MM/yyyy")
            dt1 = InsuDB.GetUploadedFilesEcliam(FDate, TDate)
            Dim rows As DataRow() = dt1.Select("FSTATUS<>'1'")
            ' tabDoctorTab starts as an empty table. It is replaced only when matching rows exist,
            ' because CopyToDataTable rejects an empty array.
            If rows.Length > 0 Then tabDoctorTab = rows.CopyToDataTable()

            sb.AppendLine("   " & vbTab & "<div id='DivEclaimUpload' style='width:98%;margin-top: -1%' class='LGShadow LGBorder' >")
            ' This table carries the extra class dataTable, which the other two report tables do
            ' not have.
            sb.AppendLine("  <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable dataTable ' id='tblfilesDetails'>  ")
            sb.AppendLine("     <tbody>")
            sb.AppendLine("      <tr style='font-weight:bold;background-color: rgb(221, 221, 221);'> ")
            sb.AppendLine("        <td><b>SI#</b></td>  ")
            sb.AppendLine("        <td><b>Submission Date</b></td>")
            sb.AppendLine("        <td><b>Rem No</b></td>")
            sb.AppendLine("        <td><b>File Name</b></td>")
            sb.AppendLine("        <td align='right'><b>Net Amt</b></td>")
            sb.AppendLine("        <td align='right'><b>Paid Amt</b></td>")
            sb.AppendLine("        <td align='right'><b>Rejected Amt</b></td>")
            sb.AppendLine("        <td align='right'><b>No Of Claims</b></td>")
            sb.AppendLine("        <td>&nbsp;&nbsp;</td>")
            sb.AppendLine("      </tr>                ")

            Dim dtFD As String
            For Each dr As DataRow In tabDoctorTab.Select()
                count = count + 1
                sb.AppendLine("<tr>")
                sb.AppendLine("<td>" & count & "</td>")
                dtFD = genfun.GetDateString(dr("SUBDATE"), "dd/MM/yyyy")
                sb.AppendLine("<td>" & dtFD & "</td>")
                sb.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(dr("rem_no"))) & "</td>")
                sb.AppendLine("<td >" & HttpUtility.HtmlEncode(Convert.ToString(dr("FILENAME"))) & "</td>")
                sb.AppendLine("<td align='right'>" & FormatNumber(CDbl(dr("NETAMT")), 2) & "</td>")
                sb.AppendLine("<td align='right'>" & FormatNumber(CDbl(dr("PAIDAMT")), 2) & "</td>")
                sb.AppendLine("<td align='right'>" & FormatNumber(CDbl(dr("REJ")), 2) & "</td>")
                ' REC_COUNT is concatenated as-is, without HTML encoding or number formatting.
                sb.AppendLine("<td align='right'>" & dr("REC_COUNT") & "</td>")
                sb.AppendLine("<td></td>")
                sb.AppendLine("</tr>")
            Next
            If count = 0 Then
                sb.AppendLine("<tr style='cursor:default'>")
                sb.AppendLine("<td colspan='5' style='text-align:left'>No Data Found !</td>")
                sb.AppendLine("</tr>")
            End If
            sb.AppendLine("        </tbody></table>")
            sb.AppendLine(" </div>")

            Response.Write(sb.ToString())
        Catch ex As Exception
            genfun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Writes an unordered list of links for TPA names matching sWord. Clicking a link passes that
    ''' row's name and code to the client function InsertTPAForChart.
    ''' </summary>
    Private Sub FB_GetTPAForChart(ByVal sWord As String)
        Dim instbl As New InsuranceBLL
        Dim tab As New DataTable
        Dim sbReg As New StringBuilder
        Try
            ' The search text is upper-cased and its single quotes doubled before lookup.
            ' HighlightMatch gets the raw sWord, and since it matches case-insensitively it still
            ' finds the text in upper-case names.
            tab = instbl.GetTPA(sWord.ToUpper().Replace("'", "''"))
            ' The opening and closing list tags depend on the total row count, while the items
            ' below include only TYPE 'T' rows. A result with only other types therefore produces
            ' an empty list.
            If tab.Rows.Count > 0 And Not IsNothing(tab) Then
                sbReg.AppendLine("<Ul>")
            End If
            ' Only rows whose TYPE column equals 'T' become list items. Any other rows returned by
            ' GetTPA are left out.
            For Each dr As DataRow In tab.Select("[TYPE]='T'")
                sbReg.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertTPAForChart('" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(dr("NAME").ToString())) & "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Convert.ToString(dr("CODE")))) & "');"">" & HighlightMatch(dr("NAME").ToString(), sWord) & "</a></li>")
            Next
            ' An empty result writes an empty string, so the client receives no list markup at
            ' all.
            If tab.Rows.Count > 0 Then sbReg.AppendLine("</Ul>")
            Response.Write(sbReg.ToString())
        Catch ex As Exception
            Dim genFn As New GenFunction
            genFn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex)
        End Try
    End Sub
    ''' <summary>
    ''' Writes a list of insurance names for a TPA as clickable items that call
    ''' InsertInsuranceForChart. It applies the same encoding as the TPA list but no TYPE filter.
    ''' </summary>
    Private Sub FB_GetInsuranceListForChart(ByVal TpaCode As String, ByVal sWord As String)

        Dim instbl As New InsuranceBLL
        Dim tab As New DataTable
        Dim sbReg As New StringBuilder
        Try
            ' Only sWord is upper-cased and has its single quotes doubled. TpaCode is passed to
            ' GetInsuranceList unchanged.
            tab = instbl.GetInsuranceList(TpaCode, sWord.ToUpper().Replace("'", "''"))
            If tab.Rows.Count > 0 And Not IsNothing(tab) Then
                sbReg.AppendLine("<Ul>")
            End If
            ' Every returned row becomes a list item here. Unlike the TPA list, there is no TYPE
            ' filter.
            For Each dr As DataRow In tab.Rows
                ' The raw sWord, not the upper-cased and quote-doubled search value, is passed to
                ' HighlightMatch for the visible link text.
                sbReg.AppendLine("<li><a href='javascript:void(0)' onclick=""javascript:InsertInsuranceForChart('" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(dr("NAME").ToString())) & "','" & HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(Convert.ToString(dr("CODE")))) & "');"">" & HighlightMatch(dr("NAME").ToString(), sWord) & "</a></li>")
            Next
            If tab.Rows.Count > 0 Then sbReg.AppendLine("</Ul>")
            Response.Write(sbReg.ToString())
        Catch ex As Exception
            Dim genFn As New GenFunction
            genFn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex)
        End Try

    End Sub
    ''' <summary>
    ''' Lists held submitted invoices for a date range, optionally narrowed by company and tpa. Both
    ''' default to empty strings and are passed to GetSubmissionEclaim as given. Dates use the same
    ''' fallbacks as the report methods: today for a bad From date, and the From date for a bad To
    ''' date.
    ''' </summary>
    Private Sub EC_HoldedSubmittedBills(fdte As String, tdte As String, Optional ByVal company As String = "", Optional ByVal tpa As String = "")

        Dim genfun As New GenFunction
        Try
            Dim dt1 As New DataTable
            Dim InsuDB As New InsuranceBLL
            Dim sb As New StringBuilder
            Dim FromDate As Date
            Dim ToDate As Date
            Dim count As Integer = 0
            Dim dtFD As String
            If genfun.ConvertToDate(fdte, FromDate, "dd/MM/yyyy") = False Then
                FromDate = Date.Today
            End If

            If genfun.ConvertToDate(tdte, ToDate, "dd/MM/yyyy") = False Then
                ToDate = FromDate
            End If
            genfun.ConvertToDate(fdte, FromDate, "dd/MM/yyyy")
            genfun.ConvertToDate(tdte, ToDate, "dd/MM/yyyy")
            ' No status filter is applied, so every returned row is rendered in the order
            ' GetSubmissionEclaim gives.
            dt1 = InsuDB.GetSubmissionEclaim(FromDate, ToDate, company, tpa)

            sb.AppendLine("<div id='DivDashBoardOP' style='width:98%;margin-top: -1%' class='CommonTable' >")

            ' The summary tab is emitted hidden with display:none. Its text is static and does not
            ' depend on the data.
            sb.AppendLine("   " & vbTab & "<div id='DivRight1' class='Sidetab' style='display:none'   >Summary Information</div>")
            sb.AppendLine("   " & vbTab & "<div id='DivEclaimUpload'   >")
            sb.AppendLine("  <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblHoldedDetails'>  ")

            sb.AppendLine("     <tbody>")

            sb.AppendLine("      <tr style='font-weight:bold;background-color: rgb(221, 221, 221);font-size:large'> ")
            sb.AppendLine("        <td><b>SI#</b></td>  ")
            sb.AppendLine("        <td><b>Company</b></td>")
            sb.AppendLine("        <td><b>Sub Group</b></td>")
            sb.AppendLine("        <td><b>Patient No</b></td>")
            sb.AppendLine("        <td><b>Invoice No</b></td>")
            sb.AppendLine("        <td><b>Invoice Date</b></td>")
            sb.AppendLine("        <td align='right'><b>Amount</b></td>")
            sb.AppendLine("      </tr>                ")


            For Each dr As DataRow In dt1.Select()
                count = count + 1
                sb.AppendLine("<tr>")
                sb.AppendLine("<td>" & count & "</td>")
                sb.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(dr("COMPANY"))) & "</td>")
                sb.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(dr("SUBGROUP"))) & "</td>")
                sb.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(dr("PTNO"))) & "</td>")
                sb.AppendLine("<td>" & HttpUtility.HtmlEncode(Convert.ToString(dr("INVNO"))) & "</td>")
                ' Invoice dates are formatted as dd/MM/yyyy, the same format used to parse the
                ' request dates.
                dtFD = genfun.GetDateString(dr("INVDATE"), "dd/MM/yyyy")
                sb.AppendLine("<td>" & dtFD & "</td>")
                ' AMT goes through CDbl. A non-numeric or null value would throw, abort the whole
                ' fragment and reach only the log.
                sb.AppendLine("<td align='right'>" & FormatNumber(CDbl(dr("AMT")), 2) & "</td>")
                sb.AppendLine("</tr>")
            Next
            ' With no rows, a single message row replaces the data rows. It sits under the
            ' seven-column header.
            If count = 0 Then
                sb.AppendLine("<tr style='cursor:default'>")
                sb.AppendLine("<td colspan='6' style='text-align:left'>No Data Found !</td>")
                sb.AppendLine("</tr>")
            End If
            sb.AppendLine("        </tbody></table>")
            sb.AppendLine(" </div>")
            sb.AppendLine(" </div>")
            sb.AppendLine(" </div>")

            ' As in the other methods, the complete fragment is written in a single Response.Write
            ' call after every row has rendered.
            Response.Write(sb.ToString())
        Catch ex As Exception
            genfun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & System.Web.HttpContext.Current.Request.RawUrl, ex)
        End Try
    End Sub
#End Region
End Class
