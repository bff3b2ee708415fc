' Builds an HTML fragment for a procedure-request dashboard and writes it straight to the response
' for a client-side caller to insert. A single private routine does all of the work. It turns the
' incoming text dates into a date range and then reads request rows through InsuranceBLL. The
' ppage argument chooses between two layouts: a flat table with one line per procedure detail, or
' one or two status tables chosen by FilterBy. All markup is collected in one StringBuilder and
' written once at the end, so a failure part-way through is logged and leaves the response empty.
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Services.Protocols
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.IO
Imports System.Data
Imports System.Math
Imports System.Data.SqlClient
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls.WebControl
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports System.Text
Imports System.Security.Cryptography
Imports System.Web.SessionState
Partial Class InsAjaxRequest
    Inherits System.Web.UI.Page
    Implements IRequiresSessionState
#Region "Procedure Request Dashboard"

    ''' <summary>
    ''' Each argument arrives as text. When ppage is "Insprereq", Status filters the per-request
    ''' detail rows. For any other ppage, Status goes into both request queries, and FilterBy
    ''' decides which tables appear. The Optional defaults apply only when a caller leaves an
    ''' argument out; an explicit empty string stays empty unless it is normalised below.
    ''' </summary>
    Private Sub INS_DashBoardPSRequestPRO(ByVal fromDate As String, ByVal todate As String, Optional ByVal Status As String = "All", Optional ByVal TPA As String = "", Optional ByVal Insurance As String = "", Optional ByVal ppage As String = "", Optional ByVal ptno As String = "", Optional ByVal FilterBy As String = "ALL")
        ' The GenFunction instance is used for date parsing and for writing to the log in the
        ' Catch block.
        Dim fn As New GenFunction
        ' strNo is the running row number shown in the Sl# column. It is reset before each status
        ' table, and a zero after a loop means no rows were written, which triggers the "no
        ' requests" row.
        Dim strNo As Integer = 0
        Dim bllIns As New Cylaza.Mediware.CAS.Domain.InsuranceBLL
        ' fDate and tDate hold the resolved range passed to every GetProcedureRequests call below.
        Dim fDate, tDate As Date
        Dim row1 As DataRow
        Dim tblITM As DataTable
        Dim strHtml As New StringBuilder
        Dim bllSettings As New Cylaza.Mediware.CAS.Domain.SettingsBLL
        Dim HospitalDto As New Cylaza.Mediware.CAS.Core.HospitalSettingsDto
        Dim tblReq As DataTable
        Dim bllMenu As New Cylaza.Mediware.CAS.Domain.MenuBLL
        Dim subMenuId, moduleId, mainMenuId, menuUrl As Object
        Dim tblUrl As DataTable
        Dim strurl As String
        ' An empty value or the literal text "undefined" is treated as ALL, so a missing filter
        ' shows every table rather than none.
        If FilterBy = "" Or FilterBy = "undefined" Then
            FilterBy = "ALL"
        End If
        Try
            ' Hospital settings are read once per call; only WebImagePath is used, to build
            ' patient photo URLs in the status tables.
            HospitalDto = bllSettings.GetHospitalSettings()
            tblITM = New DataTable
            tblReq = New DataTable
            ' An empty fromDate defaults to today. If ConvertToDate reports False for text not in
            ' dd/MM/yyyy form, it also falls back to today, so the queries always get a valid
            ' start date.
            If fromDate = "" Then
                fDate = Date.Today
            Else
                If fn.ConvertToDate(fromDate, fDate, "dd/MM/yyyy") = False Then
                    fDate = Date.Today
                End If
            End If
            ' The end date follows the start date when it is empty or unparsable. A request that
            ' sends only a valid fromDate therefore queries that single day.
            If todate = "" Then
                tDate = fDate
            Else
                If fn.ConvertToDate(todate, tDate, "dd/MM/yyyy") = False Then
                    tDate = fDate
                End If
            End If

            tblUrl = New DataTable
            ' Looks up a menu entry by the unique id PATIENT_SEARCH and builds a link from its
            ' columns. Each DBNull column becomes an empty string, so the concatenation cannot
            ' fail on nulls.
            tblUrl = bllMenu.GetMenuFromUniqId("PATIENT_SEARCH")
            If tblUrl.Rows.Count > 0 Then
                subMenuId = IIf(IsDBNull(tblUrl.Rows(0)("NSUBMENU_ID")), "", tblUrl.Rows(0)("NSUBMENU_ID"))
                moduleId = IIf(IsDBNull(tblUrl.Rows(0)("CMODULE")), "", tblUrl.Rows(0)("CMODULE"))
                mainMenuId = IIf(IsDBNull(tblUrl.Rows(0)("NMAIN_MENU")), "", tblUrl.Rows(0)("NMAIN_MENU"))
                menuUrl = IIf(IsDBNull(tblUrl.Rows(0)("CMENU_URL")), "", tblUrl.Rows(0)("CMENU_URL"))
                ' For example, menuUrl "page.aspx?x=1" with submenu 5, main menu 2 and module "M"
                ' gives "page.aspx?x=1&Nsubmenuid=5&Submenuid=2&Module=M".
                strurl = menuUrl & "&Nsubmenuid=" & subMenuId & "&Submenuid=" & mainMenuId & "&Module=" & moduleId
            End If
            ' The "Insprereq" layout lists every procedure under each request. Any other ppage
            ' value gets the status-table layout in the Else branch.
            If ppage = "Insprereq" Then
                ' A Nothing insurance value is replaced with an empty string before it is passed
                ' to the query.
                If Insurance Is Nothing Then
                    Insurance = ""
                End If

                ' The status argument is fixed to "ALL" here, so every request in the range comes
                ' back and status filtering happens per detail row below. The trailing comma
                ' leaves the last optional parameter at its default.
                tblReq = bllIns.GetProcedureRequests(fDate, tDate, "ALL", "Insprereq", TPA, Insurance, "", ptno,)
                strHtml.AppendLine("<div id='DivDashBoardOP' class='LGShadow' style='width: 98%;margin-top: -2%' >")
                strHtml.AppendLine("   	<div id='DivOutPatListCompleted'   >")
                strHtml.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='0' class='CommonTable' id='tblDashBoardPops'>")
                strHtml.AppendLine("    <thead>")
                strHtml.AppendLine("      <tr>")
                ' The header has thirteen columns. The first seven describe the request, and the
                ' last six describe one procedure line.
                strHtml.AppendLine("        <th style='width:5%;text-align:center'>Sl#</th>")
                strHtml.AppendLine("        <th style='width:10%;'>Policy/Card No.</th>")
                strHtml.AppendLine("        <th style='width:10%;'>Patient ID</th>")
                strHtml.AppendLine("        <th style='width:10%;'>Patient Name</th>")
                strHtml.AppendLine("        <th style='width:10%;'>TPA</th>")
                strHtml.AppendLine("        <th style='width:10%;'>Insurance</th>")
                strHtml.AppendLine("        <th style='width:10%;'>Req. Date</th>")
                strHtml.AppendLine("        <th style='width:10%;'>Procedure</th>")
                strHtml.AppendLine("        <th style='width:5%;'>Qty</th>")
                strHtml.AppendLine("        <th style='width:5%;'>Rate</th>")
                strHtml.AppendLine("        <th style='width:10%;  padding-right: 2%;'>Discount</th>")
                strHtml.AppendLine("        <th style='width:10%;  padding-right: 2%;'>NetAmount</th>")
                strHtml.AppendLine("        <th style='width:10%;'>Status</th>")
                strHtml.AppendLine("      </tr>")
                strHtml.AppendLine("    </thead>")
                strHtml.AppendLine("    <tbody>")
                ' The "No procedure Requests" row is written only when the request query itself
                ' returns nothing.
                If tblReq.Rows.Count > 0 Then

                    For iTotal As Integer = 0 To tblReq.Rows.Count - 1
                        ' Fetches the procedure lines of one request, filtered by Status. A
                        ' request with no matching lines is skipped entirely, and strNo does not
                        ' advance for it. If every request is skipped this way, the body is left
                        ' with no rows.
                        tblITM = bllIns.GetProcedureDetails(tblReq.Rows(iTotal).Item("INC_SLNO").ToString, Status, )
                        If tblITM.Rows.Count > 0 Then
                            ' Numbering counts only the requests that are rendered. If requests 1
                            ' and 3 have lines but request 2 has none, they show as 1 and 2.
                            strNo = strNo + 1
                            strHtml.AppendLine("      <tr>")

                            strHtml.AppendLine("      <td style='width:5%;text-align:center'>" & strNo & "</td>")
                            ' Every text cell follows one pattern: DBNull becomes "", otherwise
                            ' the value is converted to proper case and then HTML-encoded. For
                            ' example "ABC12" shows as "Abc12". Because IIf evaluates both
                            ' branches, the ToString call also runs on DBNull values, which is
                            ' harmless.
                            strHtml.AppendLine("      <td style='width:10%;'>" & HttpUtility.HtmlEncode(IIf(IsDBNull(tblReq.Rows(iTotal).Item("INS_POLICYNO")), "", StrConv(tblReq.Rows(iTotal).Item("INS_POLICYNO").ToString, VbStrConv.ProperCase, 0))) & "</td>")
                            strHtml.AppendLine("      <td style='width:10%;'>" & HttpUtility.HtmlEncode(IIf(IsDBNull(tblReq.Rows(iTotal).Item("PatientNo")), "", StrConv(tblReq.Rows(iTotal).Item("PatientNo").ToString, VbStrConv.ProperCase, 0))) & "</td>")
                            strHtml.AppendLine("      <td style='width:10%;'>" & HttpUtility.HtmlEncode(IIf(IsDBNull(tblReq.Rows(iTotal).Item("PTC_PTNAME")), "", StrConv(tblReq.Rows(iTotal).Item("PTC_PTNAME").ToString, VbStrConv.ProperCase, 0))) & "</td>")
                            strHtml.AppendLine("      <td style='width:5%;'>" & HttpUtility.HtmlEncode(IIf(IsDBNull(tblReq.Rows(iTotal).Item("TPA_NAME")), "", StrConv(tblReq.Rows(iTotal).Item("TPA_NAME").ToString, VbStrConv.ProperCase, 0))) & "</td>")
                            ' The Insurance column is filled from INC_DESC.
                            strHtml.AppendLine("      <td style='width:10%;'>" & HttpUtility.HtmlEncode(IIf(IsDBNull(tblReq.Rows(iTotal).Item("INC_DESC")), "", StrConv(tblReq.Rows(iTotal).Item("INC_DESC").ToString, VbStrConv.ProperCase, 0))) & "</td>")
                            ' The request date is also passed through proper-case conversion, so
                            ' its text form depends on how the column converts to a string.
                            strHtml.AppendLine("      <td style='width:10%;'> " & HttpUtility.HtmlEncode(IIf(IsDBNull(tblReq.Rows(iTotal).Item("INS_DATE")), "", StrConv(tblReq.Rows(iTotal).Item("INS_DATE").ToString, VbStrConv.ProperCase, 0))) & "</td>")
                            ' The first procedure line shares the table row that already holds the
                            ' seven request cells. Each later line closes that row and opens a new
                            ' one.
                            For z As Integer = 0 To tblITM.Rows.Count - 1
                                ' The seven empty cells on continuation rows line up the procedure
                                ' cells under their headers. If a request column is added or
                                ' removed, this count must change with it.
                                If z <> 0 Then
                                    strHtml.AppendLine("      </tr>")
                                    strHtml.AppendLine("      <tr>")
                                    strHtml.AppendLine("      <td style='width:5%;text-align:left'></td>")
                                    strHtml.AppendLine("      <td style='width:10%;'></td>")
                                    strHtml.AppendLine("      <td style='width:10%;'></td>")
                                    strHtml.AppendLine("      <td style='width:10%;'></td>")
                                    strHtml.AppendLine("      <td style='width:5%;'></td>")
                                    strHtml.AppendLine("      <td style='width:10%;'></td>")
                                    strHtml.AppendLine("      <td style='width:10%;'></td>")


                                End If
                                strHtml.AppendLine("      <td style='width:15%;'>" & HttpUtility.HtmlEncode(IIf(IsDBNull(tblITM.Rows(z).Item("PDC_DESC")), "", StrConv(tblITM.Rows(z).Item("PDC_DESC").ToString, VbStrConv.ProperCase, 0))) & "</td>")
                                ' Quantity is written as stored, without case conversion. DBNull
                                ' gives an empty cell.
                                strHtml.AppendLine("      <td style='width:10%;'>" & HttpUtility.HtmlEncode(IIf(IsDBNull(tblITM.Rows(z).Item("PRN_QTY")), "", tblITM.Rows(z).Item("PRN_QTY").ToString)) & "</td>")
                                ' Rate, discount and net amount use Val, which turns a DBNull
                                ' (mapped to "0") into 0 and otherwise reads the leading numeric
                                ' part of the text. The result is formatted with decimalformate
                                ' and is not HTML-encoded.
                                strHtml.AppendLine("      <td style='width:10%;text-align:right; padding-right: 2%;'>" & Format(Val(IIf(IsDBNull(tblITM.Rows(z).Item("SCN_OPRATE")), "0", tblITM.Rows(z).Item("SCN_OPRATE").ToString)), decimalformate) & "</td>")
                                strHtml.AppendLine("      <td style='width:10%;text-align:right; padding-right: 2%;'>" & Format(Val(IIf(IsDBNull(tblITM.Rows(z).Item("SCN_DISCOUNTPER")), "0", tblITM.Rows(z).Item("SCN_DISCOUNTPER").ToString)), decimalformate) & "</td>")
                                strHtml.AppendLine("      <td style='width:10%;text-align:right; padding-right: 2%;'>" & Format(Val(IIf(IsDBNull(tblITM.Rows(z).Item("NetAmnt")), "0", tblITM.Rows(z).Item("NetAmnt").ToString)), decimalformate) & "</td>")
                                ' A missing status shows as "0" rather than blank, because the
                                ' DBNull branch supplies "0".
                                strHtml.AppendLine("      <td style='width:10%;text-align:right; padding-right: 2%;'>" & HttpUtility.HtmlEncode(StrConv(IIf(IsDBNull(tblITM.Rows(z).Item("Status")), "0", tblITM.Rows(z).Item("Status").ToString), VbStrConv.ProperCase, 0)) & "</td>")


                            Next

                            ' Closes the row of the last procedure line of this request; earlier
                            ' lines were closed inside the loop.
                            strHtml.AppendLine("      </tr>")

                        End If

                    Next
                Else
                    strHtml.AppendLine("      <tr>")
                    strHtml.AppendLine("      <td colspan='14' style='text-align:center;'> No procedure Requests</td>")
                    strHtml.AppendLine("      </tr>")

                End If

                strHtml.AppendLine("    </tbody>")
                strHtml.AppendLine("</table>")
                strHtml.AppendLine("</div>")
                strHtml.AppendLine("</div>")
            Else
                ' The first request query for the status tables prefixes Status with "P"; for
                ' example the default "All" becomes "PAll". TPA and Insurance pass through
                ' unchanged, and the patient number is left empty.
                tblReq = bllIns.GetProcedureRequests(fDate, tDate, "P" & Status, , TPA, Insurance, "", "", )
                strHtml.AppendLine("<div id='DivDashBoardOP' style='width:100%;margin-top: -2%' class='LGShadow' >")
                ' This "Summary Information" side tab is written hidden with display:none; any
                ' client code would have to reveal it.
                strHtml.AppendLine("   	<div id='DivRight1' class='Sidetab' style='display:none'   >Summary Information</div>")
                ' The first table appears for ALL and for the filters NP, IP and EP. Its rows are
                ' restricted further by the Select below.
                If FilterBy = "NP" Or FilterBy = "ALL" Or FilterBy = "IP" Or FilterBy = "EP" Then
                    ' With a single filter, this block gets a fixed height because it is the only
                    ' table shown. Under ALL it shares the space with the second table and gets no
                    ' height style.
                    strHtml.AppendLine("   	<div id='DivOutPatListCompleted' name='PP' " & IIf(FilterBy = "ALL", "", "style='height:92% !important;'") & " >")
                    strHtml.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblDashBoardPops'>")
                    strHtml.AppendLine("    <thead>")
                    strHtml.AppendLine("      <tr>")
                    strHtml.AppendLine("        <th align='center'>Sl#</th>")
                    strHtml.AppendLine("        <th>Policy No</th>")
                    strHtml.AppendLine("        <th>Patient ID</th>")
                    strHtml.AppendLine("        <th>Patient Name</th>")

                    strHtml.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    strHtml.AppendLine("        <th>Type</th>")
                    strHtml.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    strHtml.AppendLine("        <th>TPA</th>")
                    strHtml.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    strHtml.AppendLine("        <th>Insurance</th>")
                    strHtml.AppendLine("        <th>Doctor</th>")
                    strHtml.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    strHtml.AppendLine("        <th>Req. Date </th>")
                    strHtml.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    strHtml.AppendLine("        <th>Priority</th>")
                    strHtml.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    strHtml.AppendLine("        <th>Status</th>")
                    strHtml.AppendLine("      </tr>")
                    strHtml.AppendLine("     </thead>")
                    strHtml.AppendLine("     <tbody >")
                    strNo = 0
                    ' The first letter of FilterBy picks the INC_CLOSE code to keep: "NP" keeps
                    ' "N", "IP" keeps "I", "EP" keeps "E". IIf evaluates both branches, so Select
                    ' also runs under ALL, where it filters on "A" and its result is ignored.
                    For Each row As DataRow In IIf(FilterBy = "ALL", tblReq.Rows, tblReq.Select("INC_CLOSE='" & FilterBy.Substring(0, 1) & "'"))

                        strNo = strNo + 1
                        strHtml.AppendLine("<tr>")
                        strHtml.AppendLine("<td>" & strNo & "</td>")
                        ' A null policy number still writes an empty cell, so the row keeps the
                        ' same column count as the header.
                        If IsDBNull(row("INS_POLICYNO")) = False Then
                            strHtml.AppendLine("<td>" & HttpUtility.HtmlEncode(row("INS_POLICYNO")) & "</td>")
                        Else
                            strHtml.AppendLine("<td></td>")
                        End If

                        strHtml.AppendLine("<td>" & HttpUtility.HtmlEncode(IIf(IsDBNull(row("PatientNo")), "", row("PatientNo"))) & "</td>")

                        ' The patient name cell holds a small photo followed by the salutation and
                        ' name; the PInfoTd class is attached for styling or client script.
                        strHtml.AppendLine("<td style='font-weight:bold;vertical-align:middle;text-overflow: ellipsis;max-width: 100px;' class='PInfoTd' valign='middle'>")
                        ' Rows without a photo use a fixed placeholder image. Otherwise the URL is
                        ' WebImagePath, then "/PatientPhoto/", then the encoded file name.
                        If IsDBNull(row("PATIENTPHOTO")) Then
                            strHtml.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                        Else
                            strHtml.AppendLine("<img src='" & HospitalDto.WebImagePath & "/PatientPhoto/" & HttpUtility.HtmlEncode(IIf(IsDBNull(row("PATIENTPHOTO")), "", row("PATIENTPHOTO"))) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                        End If

                        ' Periods are removed from the salutation before one ". " is appended, so
                        ' "Mr." and "Mr" both show as "Mr. ". A null salutation becomes "", which
                        ' leaves a lone ". " before the name.
                        strHtml.AppendLine(HttpUtility.HtmlEncode(row("SalDesc").ToString.Replace(".", "")) & ". " & HttpUtility.HtmlEncode(IIf(IsDBNull(row("PatientName")), "", row("PatientName"))) & "</td>")
                        strHtml.AppendLine("<td style='width:5px'></td>")
                        ' The age text is built only from parts greater than zero. For example, 2
                        ' years, 0 months and 5 days gives the year and day spans followed by "Y "
                        ' and "D". AndAlso keeps the numeric comparison from running on DBNull.
                        Dim strAge As String = ""
                        If IsDBNull(row("YearAge")) = False AndAlso row("YearAge") > 0 Then
                            strAge = "<span style='color:orangered;'>" & IIf(IsDBNull(row("YearAge")), "", row("YearAge")) & "</span>" & "Y "
                        End If
                        If IsDBNull(row("MonthAge")) = False AndAlso row("MonthAge") > 0 Then
                            strAge += "<span style='color:orangered;'>" & IIf(IsDBNull(row("MonthAge")), "", row("MonthAge")) & "</span>" & "M "
                        End If
                        If IsDBNull(row("DayAge")) = False AndAlso row("DayAge") > 0 Then
                            strAge += "<span style='color:orangered;'>" & IIf(IsDBNull(row("DayAge")), "", row("DayAge")) & "</span>" & "D"
                        End If
                        ' The visit type from IPOP is shown in upper case.
                        If IsDBNull(row("IPOP")) = False Then
                            strHtml.AppendLine("<td>" & HttpUtility.HtmlEncode(StrConv(IIf(IsDBNull(row("IPOP")), "", row("IPOP")), VbStrConv.Uppercase, 0)) & "</td>")
                        Else
                            strHtml.AppendLine("<td></td>")
                        End If
                        strHtml.AppendLine("<td style='width:5px'></td>")

                        If IsDBNull(row("TPA_NAME")) = False Then
                            strHtml.AppendLine("<td>" & HttpUtility.HtmlEncode(StrConv(IIf(IsDBNull(row("TPA_NAME")), "", row("TPA_NAME")), VbStrConv.ProperCase, 0)) & "</td>")
                        Else
                            strHtml.AppendLine("<td></td>")
                        End If

                        strHtml.AppendLine("<td style='width:5px'></td>")
                        If IsDBNull(row("INC_DESC")) = False Then
                            ' As in the first layout, the Insurance column takes INC_DESC. The
                            ' cell is narrow and its text is truncated with an ellipsis.
                            strHtml.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;'>" & HttpUtility.HtmlEncode(StrConv(IIf(IsDBNull(row("INC_DESC")) = True, "", row("INC_DESC")), VbStrConv.ProperCase, 0)) & "</td>")
                        Else
                            strHtml.AppendLine("<td></td>")
                        End If
                        If IsDBNull(row("DOC_NAME")) = False Then
                            strHtml.AppendLine("<td>" & HttpUtility.HtmlEncode(StrConv(IIf(IsDBNull(row("DOC_NAME")), "", row("DOC_NAME")), VbStrConv.ProperCase, 0)) & "</td>")
                        Else
                            strHtml.AppendLine("<td></td>")
                        End If

                        strHtml.AppendLine("<td style='width:5px'></td>")
                        ' Unlike the neighbouring columns, a null INS_DATE writes no cell at all.
                        If IsDBNull(row("INS_DATE")) = False Then
                            strHtml.AppendLine("<td>" & HttpUtility.HtmlEncode(StrConv(IIf(IsDBNull(row("INS_DATE")), "", row("INS_DATE")), VbStrConv.ProperCase, 0)) & "</td>")
                        End If

                        strHtml.AppendLine("<td style='width:5px'></td>")

                        Dim strddl As String = ""

                        ' Only the priority codes "H" and "L" get a label. Any other value, or a
                        ' null, produces an empty spacer cell.
                        If IsDBNull(row("INS_PRIORITY")) = False Then
                            If IIf(IsDBNull(row("INS_PRIORITY")), "", row("INS_PRIORITY")) = "H" Then
                                strHtml.AppendLine("<td>High</td>")
                            ElseIf IIf(IsDBNull(row("INS_PRIORITY")), "", row("INS_PRIORITY")) = "L" Then
                                strHtml.AppendLine("<td>Low</td>")
                            Else
                                strHtml.AppendLine("<td style='width:5px'></td>")
                            End If
                        Else
                            strHtml.AppendLine("<td style='width:5px'></td>")
                        End If

                        ' strddl collects data attributes for the PLink cell: patient number,
                        ' request serial (INC_SLNO) and the INC_CLOSE code as data-screen. Each is
                        ' HTML-encoded because it sits inside a single-quoted attribute.
                        strddl = "data-ptno='" & HttpUtility.HtmlEncode(IIf(IsDBNull(row("PatientNo")), "", row("PatientNo"))) & "' "
                        strddl += "data-Slno='" & HttpUtility.HtmlEncode(IIf(IsDBNull(row("INC_SLNO")), "", row("INC_SLNO"))) & "' "
                        strddl += "data-screen='" & HttpUtility.HtmlEncode(IIf(IsDBNull(row("INC_CLOSE")), "", row("INC_CLOSE"))) & "' "

                        strHtml.AppendLine("<td class='PLink' " & strddl & " style='width:5px'></td>")

                        If IIf(IsDBNull(row("INC_CLOSE")), "", row("INC_CLOSE")) = "N" Then
                            strHtml.AppendLine("<td><div title='Pending' class='Completed RowLegend'>Pending</div></td>")
                        ElseIf IIf(IsDBNull(row("INC_CLOSE")), "", row("INC_CLOSE")) = "S" Then
                            strHtml.AppendLine("<td><div title='Sent' class='Consulted RowLegend'>Sent</div></td>")

                        ElseIf IIf(IsDBNull(row("INC_CLOSE")), "", row("INC_CLOSE")) = "Y" Then
                            strHtml.AppendLine("<td><div title='Completed' class='Arrived RowLegend'>Completed</div></td>")

                        ElseIf IIf(IsDBNull(row("INC_CLOSE")), "", row("INC_CLOSE")) = "R" Then
                            strHtml.AppendLine("<td><div title='Rejected' class='Pre-Consult RowLegend'>Rejected</div></td>")
                        ElseIf IIf(IsDBNull(row("INC_CLOSE")), "", row("INC_CLOSE")) = "Q" Then
                            strHtml.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: coral !important' title='External Query Asked'>Ext. Query Asked</div></td>")
                        ElseIf IIf(IsDBNull(row("INC_CLOSE")), "", row("INC_CLOSE")) = "D" Then
                            strHtml.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: aquamarine !important' title='External Query Replied'>Ext. Query Replied</div></td>")

                        ElseIf IIf(IsDBNull(row("INC_CLOSE")), "", row("INC_CLOSE")) = "I" Then
                            strHtml.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background:  #BEF781 !important' title='Internal Query Asked'>Int. Query Asked</div></td>")
                        ElseIf IIf(IsDBNull(row("INC_CLOSE")), "", row("INC_CLOSE")) = "E" Then
                            strHtml.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: rgba(88, 77, 252, 0.39) !important' title='Internal Query Replied'>Int. Query Replied</div></td>")

                        End If
                        strHtml.AppendLine("</tr>")

                    Next

                    ' strNo is still zero only when the filtered loop wrote no rows, so the empty
                    ' message replaces the body.
                    If strNo = 0 Then
                        strHtml.AppendLine("<tr>")
                        strHtml.AppendLine("<td colspan='25' style='text-align:center'>No Pending Procedure Requests !</td>")
                        strHtml.AppendLine("</tr>")
                    End If

                    strHtml.AppendLine("        </tbody></table>")
                    strHtml.AppendLine("    </div>")
                End If

                ' The second table is loaded with a separate query that passes Status unchanged,
                ' "All" as the fourth argument and "S" as the last argument. It runs even when
                ' FilterBy will not show this table.
                tblReq = bllIns.GetProcedureRequests(fDate, tDate, Status, "All", TPA, Insurance, "", "", "S")

                ' The second table appears for ALL and for the filters SP, QP, DP, YP and WP. A
                ' FilterBy value outside both lists, such as "XP", shows neither table and leaves
                ' only the outer wrapper.
                If FilterBy = "SP" Or FilterBy = "ALL" Or FilterBy = "QP" Or FilterBy = "DP" Or FilterBy = "YP" Or FilterBy = "WP" Then
                    ' As with the first table, the height style is added only when this table is
                    ' the only one shown.
                    strHtml.AppendLine("   	<div id='DivOutPatListCompleted'  name='SP' " & IIf(FilterBy = "ALL", "", "style='height:100%; !important'") & " >")
                    strHtml.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblDashBoardPops'>")
                    strHtml.AppendLine("    <thead>")
                    strHtml.AppendLine("      <tr>")
                    strHtml.AppendLine("        <th align='center'>Sl#</th>")
                    strHtml.AppendLine("        <th>Policy/Card No</th>")
                    strHtml.AppendLine("        <th>Patient ID</th>")
                    strHtml.AppendLine("        <th>Patient Name</th>")

                    strHtml.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    strHtml.AppendLine("        <th>Type</th>")
                    strHtml.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    strHtml.AppendLine("        <th>TPA</th>")
                    strHtml.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    strHtml.AppendLine("        <th>Insurance</th>")
                    strHtml.AppendLine("        <th>Doctor </th>")
                    strHtml.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    strHtml.AppendLine("        <th>Req. Date </th>")
                    strHtml.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    strHtml.AppendLine("        <th>Sent Date</th>")
                    strHtml.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    strHtml.AppendLine("        <th>Priority</th>")
                    strHtml.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    strHtml.AppendLine("        <th>Status</th>")
                    strHtml.AppendLine("      </tr>")
                    strHtml.AppendLine("     </thead>")
                    strHtml.AppendLine("     <tbody >")
                    strNo = 0
                    ' Uses the same first-letter filter, so "WP" keeps rows whose INC_CLOSE is
                    ' "W". The loop variable is the row1 declared at the top of the routine.
                    For Each row1 In IIf(FilterBy = "ALL", tblReq.Rows, tblReq.Select("INC_CLOSE='" & FilterBy.Substring(0, 1) & "'"))
                        strNo = strNo + 1
                        strHtml.AppendLine("<tr>")
                        strHtml.AppendLine("<td>" & strNo & "</td>")
                        If IsDBNull(row1("INS_POLICYNO")) = False Then
                            strHtml.AppendLine("<td>" & HttpUtility.HtmlEncode(row1("INS_POLICYNO")) & "</td>")
                        Else
                            strHtml.AppendLine("<td></td>")
                        End If
                        strHtml.AppendLine("<td>" & HttpUtility.HtmlEncode(IIf(IsDBNull(row1("PatientNo")), "", row1("PatientNo"))) & "</td>")

                        strHtml.AppendLine("<td style='font-weight:bold;vertical-align:middle;text-overflow: ellipsis;max-width: 100px;' class='PInfoTd' valign='middle'>")
                        If IsDBNull(row1("PATIENTPHOTO")) Then
                            strHtml.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                        Else
                            strHtml.AppendLine("<img src='" & HospitalDto.WebImagePath & "/PatientPhoto/" & HttpUtility.HtmlEncode(IIf(IsDBNull(row1("PATIENTPHOTO")), "", row1("PATIENTPHOTO"))) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                        End If

                        ' The salutation handling is the same as in the first table: its periods
                        ' are removed and a single ". " separator is added.
                        strHtml.AppendLine(HttpUtility.HtmlEncode(row1("SalDesc").ToString.Replace(".", "")) & ". " & HttpUtility.HtmlEncode(IIf(IsDBNull(row1("PatientName")), "", row1("PatientName"))) & "</td>")
                        strHtml.AppendLine("<td style='width:5px'></td>")
                        Dim strAge As String = ""
                        ' Same age rule as above. Here the value is concatenated directly because
                        ' the DBNull check has already passed.
                        If IsDBNull(row1("YearAge")) = False AndAlso row1("YearAge") > 0 Then
                            strAge = "<span style='color:orangered;'>" & row1("YearAge") & "</span>" & "Y "
                        End If
                        If IsDBNull(row1("MonthAge")) = False AndAlso row1("MonthAge") > 0 Then
                            strAge += "<span style='color:orangered;'>" & row1("MonthAge") & "</span>" & "M "
                        End If
                        If IsDBNull(row1("DayAge")) = False AndAlso row1("DayAge") > 0 Then
                            strAge += "<span style='color:orangered;'>" & row1("DayAge") & "</span>" & "D"
                        End If
                        ' Columns in this table guard DBNull with an If, so the inner StrConv
                        ' calls take the raw value without an IIf wrapper.
                        If IsDBNull(row1("IPOP")) = False Then
                            strHtml.AppendLine("<td>" & HttpUtility.HtmlEncode(StrConv(row1("IPOP"), VbStrConv.Uppercase, 0)) & "</td>")
                        Else
                            strHtml.AppendLine("<td></td>")
                        End If
                        strHtml.AppendLine("<td style='width:5px'></td>")

                        If IsDBNull(row1("TPA_NAME")) = False Then
                            strHtml.AppendLine("<td>" & HttpUtility.HtmlEncode(StrConv(row1("TPA_NAME"), VbStrConv.ProperCase, 0)) & "</td>")
                        Else
                            strHtml.AppendLine("<td></td>")
                        End If

                        strHtml.AppendLine("<td style='width:5px'></td>")

                        If IsDBNull(row1("INC_DESC")) = False Then
                            strHtml.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;'>" & HttpUtility.HtmlEncode(StrConv(row1("INC_DESC"), VbStrConv.ProperCase, 0)) & "</td>")
                        Else
                            strHtml.AppendLine("<td></td>")
                        End If


                        If IsDBNull(row1("DOC_NAME")) = False Then
                            strHtml.AppendLine("<td>" & HttpUtility.HtmlEncode(StrConv(row1("DOC_NAME"), VbStrConv.ProperCase, 0)) & "</td>")
                        Else
                            strHtml.AppendLine("<td></td>")
                        End If
                        strHtml.AppendLine("<td style='width:5px'></td>")
                        If IsDBNull(row1("INS_DATE")) = False Then
                            strHtml.AppendLine("<td>" & HttpUtility.HtmlEncode(StrConv(row1("INS_DATE"), VbStrConv.ProperCase, 0)) & "</td>")
                        End If
                        strHtml.AppendLine("<td style='width:5px'></td>")
                        ' The Sent Date column exists only in this table. A null value writes a
                        ' spacer cell so the columns stay aligned.
                        If IsDBNull(row1("INS_SENDDATE")) = False Then
                            strHtml.AppendLine("<td>" & HttpUtility.HtmlEncode(StrConv(row1("INS_SENDDATE"), VbStrConv.ProperCase, 0)) & "</td>")
                        Else
                            strHtml.AppendLine("<td style='width:5px'></td>")
                        End If

                        strHtml.AppendLine("<td style='width:5px'></td>")

                        Dim strddl As String = ""

                        If IsDBNull(row1("INS_PRIORITY")) = False Then
                            If row1("INS_PRIORITY") = "H" Then
                                strHtml.AppendLine("<td>High</td>")
                            ElseIf row1("INS_PRIORITY") = "L" Then
                                strHtml.AppendLine("<td>Low</td>")
                            Else
                                strHtml.AppendLine("<td style='width:5px'></td>")
                            End If
                        Else
                            strHtml.AppendLine("<td style='width:5px'></td>")
                        End If

                        ' The same data attributes are written for client script. Here they are
                        ' encoded straight from the row without a DBNull check.
                        strddl = "data-ptno='" & HttpUtility.HtmlEncode(row1("PatientNo")) & "' "
                        strddl += "data-Slno='" & HttpUtility.HtmlEncode(row1("INC_SLNO")) & "' "
                        strddl += "data-screen='" & HttpUtility.HtmlEncode(row1("INC_CLOSE")) & "' "

                        strHtml.AppendLine("<td class='PLink' " & strddl & "style='width:5px'></td>")


                        ' This table recognises the same codes as the first table plus "W", shown
                        ' as External Query Submitted.
                        If row1("INC_CLOSE") = "N" Then
                            strHtml.AppendLine("<td><div title='Pending' class='Completed RowLegend'>Pending</div></td>")
                        ElseIf row1("INC_CLOSE") = "S" Then
                            strHtml.AppendLine("<td><div title='Sent' class='Consulted RowLegend'>Sent</div></td>")
                        ElseIf row1("INC_CLOSE") = "Y" Then
                            strHtml.AppendLine("<td><div title='Completed' class='Arrived RowLegend'>Completed</div></td>")
                        ElseIf row1("INC_CLOSE") = "R" Then
                            strHtml.AppendLine("<td><div title='Rejected' class='Pre-Consult RowLegend'>Rejected</div></td>")
                        ElseIf row1("INC_CLOSE") = "Q" Then
                            strHtml.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: coral !important' title='External Query Asked'>Ext. Query Asked</div></td>")
                        ElseIf row1("INC_CLOSE") = "D" Then
                            strHtml.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: aquamarine !important' title='External Query Replied'>Ext. Query Replied</div></td>")
                        ElseIf row1("INC_CLOSE") = "I" Then
                            strHtml.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: #BEF781 !important' title='Internal Query Asked'>Int. Query Asked</div></td>")
                        ElseIf row1("INC_CLOSE") = "E" Then
                            strHtml.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: rgba(88, 77, 252, 0.39) !important' title='Internal Query Replied'>Int. Query Replied</div></td>")
                        ElseIf row1("INC_CLOSE") = "W" Then
                            strHtml.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: #CCC !important' title='External Query Submitted'>Ext. Query Submitted</div></td>")
                        End If


                        strHtml.AppendLine("</tr>")


                    Next
                    ' Note that this empty row spans 14 columns, while the first table's empty row
                    ' spans 25.
                    If strNo = 0 Then
                        strHtml.AppendLine("<tr>")
                        strHtml.AppendLine("<td colspan='14' style='text-align:center'>No  Procedure Requests !</td>")
                        strHtml.AppendLine("</tr>")
                    End If
                    strHtml.AppendLine("        </tbody></table>")
                    strHtml.AppendLine("    </div>")
                End If
                ' Closes the DivDashBoardOP wrapper opened for the status-table layout.
                strHtml.AppendLine(" </div>")

            End If
            ' The fragment is written in one call only after both layouts are fully built. An
            ' exception anywhere above therefore skips this line and leaves the response body
            ' empty.
            Response.Write(strHtml.ToString())
        Catch ex As Exception
            ' The log entry combines the method name from reflection, the exception message and
            ' the raw request URL, and the exception itself is passed along. The exception is not
            ' rethrown, so the caller receives no error text.
            fn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
    
#End Region
End Class
