' Builds an HTML dashboard of insurance pre-approval requests for a date range and writes it
' straight into the page response. The single method parses the dates, fetches two request lists
' through InsuranceBLL, and renders up to two tables whose presence and row filter are chosen by
' FilterBy. Each row carries a PLink cell with patient number, request serial and status as data
' attributes, plus a status legend cell. All markup is collected in one StringBuilder and written
' only at the end, so an exception drops the partial markup and only logs the error.
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Services.Protocols
Imports System.Web.UI
Imports System.IO
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.Security
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports System.Text
Imports System.Web.Script.Serialization

Partial Public Class InsAjaxRequest
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Renders the pre-approval dashboard for FromDate..ToDate, both expected as dd/MM/yyyy. Status
    ''' goes to both list queries, prefixed with "P" for the first. FilterBy decides the sections:
    ''' NPRE, IPRE and EPRE show only the first table, APRE, SPRE, RPRE, QPRE, DPRE and WEQS show
    ''' only the second, and ALL shows both unfiltered. Any other value yields only the outer div
    ''' and hidden side tab. In a filtered section rows are kept when PreReqStatus equals FilterBy's
    ''' first letter, e.g. "WEQS" keeps 'W'.
    ''' </summary>
    Private Sub INS_DashBoardPreRequest(ByVal FromDate As String, Optional ByVal ToDate As String = "",
                                       Optional ByVal Status As String = "All", Optional ByVal FilterBy As String = "ALL")


        ' objGen serves both for date parsing and for the error log in the Catch block.
        Dim objGen As New GenFunction
        Dim objSetBll As New SettingsBLL
        ' Loaded once per call; only its WebImagePath is read, to build patient photo URLs.
        Dim hospitalSettings As HospitalSettingsDto
        Dim insBll As New InsuranceBLL
        Dim strbulder As New StringBuilder
        Dim FDate As DateTime
        Dim TDate As DateTime
        ' Running row number for the current table, reset before each table and also used to
        ' detect an empty table.
        Dim i As Integer = 0
        Dim gender As String
        ' Collects the data attributes written onto each row's PLink cell.
        Dim class2 As String = ""
        Dim dt As New DataTable
        Try
            hospitalSettings = objSetBll.GetHospitalSettings()
            Dim OutPatDT As New DataTable
            ' An empty or unparsable FromDate falls back to today, so the dashboard always has a
            ' start date.
            If FromDate = "" Then
                FDate = System.DateTime.Today
            ElseIf objGen.ConvertToDate(FromDate, FDate, "dd/MM/yyyy") = False Then
                FDate = System.DateTime.Today
            End If
            ' ToDate falls back to the start date, so a blank or bad ToDate gives a one-day range.
            If ToDate = "" Then
                TDate = FDate
            ElseIf objGen.ConvertToDate(ToDate, TDate, "dd/MM/yyyy") = False Then
                TDate = FDate
            End If
            ' The first list is requested with "P" in front of Status, e.g. the default "All" is
            ' sent as "PAll". The second list, fetched later, gets Status unchanged.
            OutPatDT = insBll.GetInsurancePreRequestList(FDate, TDate, "P" & Status, "")

            ' Outer container opened here and closed after both sections, whichever of them
            ' render.
            strbulder.AppendLine("<div id='DivDashBoardOP' style='width:100%;margin-top: -2%' class='LGShadow' >")
            strbulder.AppendLine("   " & vbTab & "<div id='DivRight1' class='Sidetab' style='display:none'   >Summary Information</div>")
            If FilterBy = "NPRE" Or FilterBy = "ALL" Or FilterBy = "IPRE" Or FilterBy = "EPRE" Then
                strbulder.AppendLine("   <h1>Pending Pre-Approval Requests</h1>")
                strbulder.AppendLine("   " & vbTab & "<div id='DivOutPatListCompleted'   >")
                strbulder.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblDashBoardPops'>")
                strbulder.AppendLine("    <thead>")
                strbulder.AppendLine("      <tr>")
                strbulder.AppendLine("        <th align='center'>Sl#</th>")
                strbulder.AppendLine("        <th>Patient ID</th>")
                strbulder.AppendLine("        <th>Patient Name</th>")
                strbulder.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strbulder.AppendLine("        <th>TPA  </th>")
                strbulder.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strbulder.AppendLine("        <th>Insurance </th>")
                strbulder.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strbulder.AppendLine("        <th>Policy </th>")
                strbulder.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strbulder.AppendLine("        <th>Policy/Card No</th>")
                strbulder.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strbulder.AppendLine("        <th>Doctor Name</th>")
                strbulder.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strbulder.AppendLine("        <th>Bed No</th>")
                strbulder.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strbulder.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strbulder.AppendLine("        <th style='text-align: right;'>Req. Amt</th>")
                strbulder.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strbulder.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strbulder.AppendLine("        <th>Status</th>")
                strbulder.AppendLine("      </tr>")
                strbulder.AppendLine("     </thead>")
                strbulder.AppendLine("     <tbody >")
                ' Reset so the serial column starts at 1 in this table.
                i = 0

                ' IIf returns Object, so the loop late-binds over either the row collection or the
                ' DataRow array from Select. IIf evaluates both branches, so Select runs even for
                ' ALL and its result is discarded. FilterBy is never empty here because the
                ' section test above only admits the listed codes, so Substring(0, 1) has a
                ' character to take.
                For Each OPRow As DataRow In IIf(FilterBy = "ALL", OutPatDT.Rows, OutPatDT.Select("PreReqStatus='" & FilterBy.Substring(0, 1) & "'"))
                    i = i + 1
                    strbulder.AppendLine("<tr>")
                    strbulder.AppendLine("<td>" & i & "</td>")
                    ' HtmlText wraps every database value placed into markup in this method.
                    strbulder.AppendLine("<td>" & HtmlText(OPRow("PatientNo")) & "</td>")
                    strbulder.AppendLine("<td style='font-weight:bold;vertical-align:middle;text-overflow: ellipsis;max-width: 100px;' class='PInfoTd' valign='middle'>")
                    ' A null photo name shows the default image. Otherwise the URL is the
                    ' hospital's WebImagePath plus /PatientPhoto/ plus the stored file name.
                    If IsDBNull(OPRow("PATIENTPHOTO")) Then
                        strbulder.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                    Else
                        strbulder.AppendLine("<img src='" & hospitalSettings.WebImagePath & "/PatientPhoto/" & HtmlText(OPRow("PATIENTPHOTO")) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                    End If
                    ' Dots are removed from the salutation and one ". " is added back, so "Mr."
                    ' and "Mr" both render as "Mr. ". A null salutation converts to an empty
                    ' string, leaving ". " before the name.
                    strbulder.AppendLine(HtmlText(OPRow("SalDesc").ToString().Replace(".", "")) & ". " & HtmlText(OPRow("PatientName")))
                    ' Requests with ExtendStatus "E" get a small E badge after the patient name.
                    If OPRow("ExtendStatus") = "E" Then
                        strbulder.AppendLine(" <span class='UserName span1' >E</span>")
                    End If
                    strbulder.AppendLine("</td>")

                    ' Blank spacer cell that matches the empty header after Patient Name.
                    strbulder.AppendLine("<td style='width:5px'></td>")
                    gender = ""
                    If (Not IsDBNull(OPRow("YearAge")) AndAlso OPRow("YearAge") > 0) Then
                        gender = "<span style='color:orangered;'>" & OPRow("YearAge") & "</span>" & "Y "
                    End If
                    If (Not IsDBNull(OPRow("MonthAge")) AndAlso OPRow("MonthAge") > 0) Then
                        gender = gender & "<span style='color:orangered;'>" & OPRow("MonthAge") & "</span>" & "M "
                    End If
                    If (Not IsDBNull(OPRow("DayAge")) AndAlso OPRow("DayAge") > 0) Then
                        gender = gender & "<span style='color:orangered;'>" & OPRow("DayAge") & "</span>" & "D"
                    End If

                    ' A null TPA still emits a cell, so every row keeps the 21 columns of the
                    ' header.
                    If Not IsDBNull(OPRow("TpaName")) Then
                        strbulder.AppendLine("<td>" & HtmlText(StrConv(CType(OPRow("TpaName"), String), VbStrConv.ProperCase)) & "</td>")
                    Else
                        strbulder.AppendLine("<td style='width:5px'></td>")
                    End If
                    strbulder.AppendLine("<td style='width:5px'></td>")
                    ' The insurance description is proper-cased, and the style clips long text
                    ' with an ellipsis at 100px.
                    If Not IsDBNull(OPRow("InsDesc")) Then
                        strbulder.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;'>" & HtmlText(StrConv(CType(OPRow("InsDesc"), String), VbStrConv.ProperCase)) & "</td>")
                    Else
                        strbulder.AppendLine("<td style='width:5px'></td>")
                    End If
                    strbulder.AppendLine("<td style='width:5px'></td>")
                    ' A null PolicyName or PolicyNo converts to an empty string.
                    strbulder.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;'>" & HtmlText(StrConv(OPRow("PolicyName").ToString, VbStrConv.ProperCase)) & "</td>")
                    strbulder.AppendLine("<td style='width:4px'></td>")
                    class2 = ""

                    ' This table shows the policy number in upper case. The second table
                    ' proper-cases it.
                    strbulder.AppendLine("<td>" & HtmlText(StrConv(OPRow("PolicyNo").ToString, VbStrConv.Uppercase)) & "</td>")
                    strbulder.AppendLine("<td  style='width:3px'></td>")
                    ' Doctor and bed cells follow the same rule: a null value still gets a
                    ' placeholder cell so the columns stay aligned.
                    If Not IsDBNull(OPRow("DoctorName")) Then
                        strbulder.AppendLine("<td >" & HtmlText(StrConv(CType(OPRow("DoctorName"), String), VbStrConv.ProperCase)) & "</td>")
                    Else
                        strbulder.AppendLine("<td style='width:5px'></td>")
                    End If
                    strbulder.AppendLine("<td style='width:5px'></td>")
                    If Not IsDBNull(OPRow("BedNo")) Then
                        strbulder.AppendLine("<td>" & HtmlText(OPRow("BedNo")) & "</td>")
                    Else
                        strbulder.AppendLine("<td style='width:5px'></td>")
                    End If
                    strbulder.AppendLine("<td style='width:2px'></td>")
                    strbulder.AppendLine("<td style='width:1px'></td>")
                    ' Val reads the leading number of the amount's text, so a null amount (empty
                    ' string) shows as 0, and "1250.5" is formatted with decimalformate.
                    strbulder.AppendLine("<td style='text-align:right'>" & Format(Val(OPRow("PreReqAmnt").ToString), decimalformate) & "</td>")
                    strbulder.AppendLine("<td style='width:4px'></td>")
                    ' The PLink cell carries patient number, request serial and status, so client
                    ' script can tell which request a row stands for.
                    class2 = "data-ptno='" & HtmlText(OPRow("PatientNo")) & "'"
                    class2 = class2 & "data-ReqNo='" & HtmlText(OPRow("PreReqSlNo")) & "'"
                    class2 = class2 & "data-screen='" & HtmlText(OPRow("PreReqStatus")) & "'"
                    strbulder.AppendLine("<td class='PLink' " & class2 & "  style='width:5px'></td>")
                    ' Maps the one-letter status to its legend: N Pending, S Sent, A Approved, R
                    ' Rejected, Q/D external query asked/replied, I/E internal query
                    ' asked/replied, W external query submitted. A status outside these letters
                    ' emits no status cell, so that row ends one cell short.
                    If (OPRow("PreReqStatus") = "N") Then
                        strbulder.AppendLine("<td><div class='Completed RowLegend' title='Pending'>Pending</div></td>")
                    ElseIf (OPRow("PreReqStatus") = "S") Then
                        strbulder.AppendLine("<td><div class='Consulted RowLegend' title='Sent' >Sent</div></td>")
                    ElseIf (OPRow("PreReqStatus") = "A") Then
                        strbulder.AppendLine("<td><div class='Arrived RowLegend' title='Approved' >Approved</div></td>")
                    ElseIf (OPRow("PreReqStatus") = "R") Then
                        strbulder.AppendLine("<td><div class='Pre-Consult RowLegend' title='Rejected' >Rejected</div></td>")
                    ElseIf (OPRow("PreReqStatus") = "Q") Then
                        strbulder.AppendLine("<td><div class='Pre-Consult RowLegend' title='External Query Asked' style='background:coral !important'>Ext. Query Asked</div></td>")
                    ElseIf (OPRow("PreReqStatus") = "D") Then
                        strbulder.AppendLine("<td><div class='Pre-Consult RowLegend' title='External Query Replied' style='background:aquamarine !important'>Ext. Query Replied</div></td>")
                    ElseIf (OPRow("PreReqStatus") = "I") Then
                        strbulder.AppendLine("<td><div class='Pre-Consult RowLegend' title='Internal Query Asked' style='background:#BEF781 !important'>Int. Query Asked</div></td>")
                    ElseIf (OPRow("PreReqStatus") = "E") Then
                        strbulder.AppendLine("<td><div class='Pre-Consult RowLegend' title='Internal Query Replied' style='background:rgba(88, 77, 252, 0.39) !important'>Int. Query Replied</div></td>")
                    ElseIf (OPRow("PreReqStatus") = "W") Then
                        strbulder.AppendLine("<td><div class='Pre-Consult RowLegend' title='External Query Submitted' style='background: #CCC !important'>Ext. Query Submitted</div></td>")
                    End If
                    strbulder.AppendLine("</tr>")
                Next
                ' With no rows, a single message row spans all 21 header columns.
                If (i = 0) Then
                    strbulder.AppendLine("<tr>")
                    strbulder.AppendLine("<td colspan='21' style='text-align:center'>No Pending Pre-Approval Requests !</td>")
                    strbulder.AppendLine("</tr>")
                End If
                strbulder.AppendLine("        </tbody></table>")
                strbulder.AppendLine("    </div>")
            End If
            ' The second list is fetched whether or not FilterBy shows the second table.
            dt = insBll.GetInsurancePreRequestList(FDate, TDate, Status, "")
            ' The second table is shown for ALL and for the codes whose first letter is A, S, R,
            ' Q, D or W.
            If FilterBy = "ALL" Or FilterBy = "APRE" Or FilterBy = "SPRE" Or FilterBy = "RPRE" Or FilterBy = "QPRE" Or FilterBy = "DPRE" Or FilterBy = "WEQS" Then
                strbulder.AppendLine("   <h1>Pre-Approval Requests" & IIf(FilterBy = "ALL", "", "</i>") & "</h1>")
                strbulder.AppendLine("   " & vbTab & "<div id='DivOutPatListCompleted' style='Height:92%;'  >")
                strbulder.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblDashBoardPops'>")
                strbulder.AppendLine("    <thead>")
                strbulder.AppendLine("      <tr>")
                strbulder.AppendLine("        <th align='center'>Sl#</th>")
                strbulder.AppendLine("        <th>Patient ID</th>")
                strbulder.AppendLine("        <th>Patient Name</th>")
                strbulder.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strbulder.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strbulder.AppendLine("        <th>TPA  </th>")
                strbulder.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strbulder.AppendLine("        <th>Insurance</th>")
                strbulder.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strbulder.AppendLine("        <th>Policy</th>")
                strbulder.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strbulder.AppendLine("        <th>Policy/Card No</th>")
                strbulder.AppendLine("        <th>&nbsp;</th>")
                strbulder.AppendLine("        <th>Doctor </th>")
                strbulder.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strbulder.AppendLine("        <th>Bed No</th>")
                strbulder.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strbulder.AppendLine("        <th style='text-align: right;'>Req. Amt</th>")
                strbulder.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strbulder.AppendLine("        <th style='text-align: right;'>Appr. Amt</th>")
                strbulder.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strbulder.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strbulder.AppendLine("        <th>Status</th>")
                strbulder.AppendLine("      </tr>")
                strbulder.AppendLine("     </thead>")
                strbulder.AppendLine("     <tbody >")
                ' Serial numbering restarts at 1 for the second table.
                i = 0

                ' Same filter as the first table, applied to the second list, e.g. "QPRE" keeps
                ' rows with PreReqStatus 'Q'.
                For Each OPRow As DataRow In IIf(FilterBy = "ALL", dt.Rows, dt.Select("PreReqStatus='" & FilterBy.Substring(0, 1) & "'"))
                    i = i + 1
                    strbulder.AppendLine("<tr>")
                    strbulder.AppendLine("<td>" & i & "</td>")
                    strbulder.AppendLine("<td>" & HtmlText(OPRow("PatientNo")) & "</td>")
                    strbulder.AppendLine("<td style='font-weight:bold;vertical-align:middle;text-overflow: ellipsis;max-width: 100px;' class='PInfoTd' valign='middle'>")
                    If IsDBNull(OPRow("PATIENTPHOTO")) Then
                        strbulder.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                    Else
                        strbulder.AppendLine("<img src='" & hospitalSettings.WebImagePath & "/PatientPhoto/" & HtmlText(OPRow("PATIENTPHOTO")) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                    End If
                    strbulder.AppendLine(HtmlText(OPRow("SalDesc").ToString().Replace(".", "")) & ". " & HtmlText(OPRow("PatientName")))
                    If OPRow("ExtendStatus") = "E" Then
                        strbulder.AppendLine(" <span class='UserName span1' >E</span>")
                    End If
                    strbulder.AppendLine("</td>")


                    ' Two spacer cells follow the name here, matching the two empty headers after
                    ' Patient Name in this table.
                    strbulder.AppendLine("<td style='width:5px'></td>")
                    gender = ""
                    If (Not IsDBNull(OPRow("YearAge")) AndAlso OPRow("YearAge") > 0) Then
                        gender = "<span style='color:orangered;'>" & OPRow("YearAge") & "</span>" & "Y "
                    End If
                    If (Not IsDBNull(OPRow("MonthAge")) AndAlso OPRow("MonthAge") > 0) Then
                        gender = gender & "<span style='color:orangered;'>" & OPRow("MonthAge") & "</span>" & "M "
                    End If
                    If (Not IsDBNull(OPRow("DayAge")) AndAlso OPRow("DayAge") > 0) Then
                        gender = gender & "<span style='color:orangered;'>" & OPRow("DayAge") & "</span>" & "D"
                    End If
                    strbulder.AppendLine("<td style='width:5px'></td>")

                    If Not IsDBNull(OPRow("TpaName")) Then
                        Dim Tpaname As String = StrConv(CType(OPRow("TpaName"), String), VbStrConv.ProperCase)
                        ' TPA names longer than 7 characters are cut to 7 and given "...", and the
                        ' full name goes in the tooltip. For example, "Global Health" (13
                        ' characters) shows as "Global ...".
                        If Tpaname.Length > 7 Then
                            strbulder.AppendLine("<td title='" & HtmlText(StrConv(CType(OPRow("TpaName"), String), VbStrConv.ProperCase)) & "'>" & HtmlText(Tpaname.Substring(0, 7)) & "...</td>")
                        Else
                            strbulder.AppendLine("<td title='" & HtmlText(Tpaname) & "'>" & HtmlText(Tpaname) & "</td>")
                        End If

                    Else
                        strbulder.AppendLine("<td style='width:5px'></td>")
                    End If
                    strbulder.AppendLine("<td style='width:5px'></td>")
                    If Not IsDBNull(OPRow("InsDesc")) Then
                        Dim InsDesc As String = StrConv(CType(OPRow("InsDesc"), String), VbStrConv.ProperCase)
                        ' Both branches output the full proper-cased description in the cell and
                        ' the tooltip. The visible width is limited only by the ellipsis style.
                        If InsDesc.Length > 12 Then
                            strbulder.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;' title='" & HtmlText(StrConv(CType(OPRow("InsDesc"), String), VbStrConv.ProperCase)) & "'>" & HtmlText(InsDesc) & "</td>")
                        Else
                            strbulder.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;' title='" & HtmlText(InsDesc) & "'>" & HtmlText(InsDesc) & "</td>")
                        End If
                        ' The spacer after the insurance cell is written in both branches, so a
                        ' null description still leaves the same number of cells.
                        strbulder.AppendLine("<td style='width:5px'></td>")
                    Else
                        strbulder.AppendLine("<td style='width:5px'></td>")
                        strbulder.AppendLine("<td style='width:5px'></td>")
                    End If
                    ' The policy name appears in both the tooltip and the cell. A null name
                    ' converts to an empty string.
                    strbulder.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;' title='" & HtmlText(StrConv(OPRow("PolicyName").ToString, VbStrConv.ProperCase)) & "'>" & HtmlText(StrConv(OPRow("PolicyName").ToString, VbStrConv.ProperCase)) & "</td>")
                    strbulder.AppendLine("<td style='width:5px'></td>")
                    class2 = ""
                    ' In this table the policy number is proper-cased, e.g. "ABC123456789" becomes
                    ' "Abc123456789".
                    Dim PolicyNoDta As String = StrConv(OPRow("PolicyNo").ToString, VbStrConv.ProperCase)
                    ' Numbers over 10 characters are cut to their first 10 with no ellipsis, e.g.
                    ' "Abc1234567" is shown, and the full number stays in the tooltip.
                    If PolicyNoDta.Length > 10 Then
                        strbulder.AppendLine("<td title='" & HtmlText(StrConv(OPRow("PolicyNo").ToString, VbStrConv.ProperCase)) & "'>" & HtmlText(PolicyNoDta.Substring(0, 10)) & "</td>")
                    Else
                        strbulder.AppendLine("<td title='" & HtmlText(StrConv(OPRow("PolicyNo").ToString, VbStrConv.ProperCase)) & "'>" & HtmlText(StrConv(OPRow("PolicyNo").ToString, VbStrConv.ProperCase)) & "</td>")
                    End If

                    strbulder.AppendLine("<td style='width:4px'></td>")
                    ' In this table a null doctor or bed gives an empty cell without the width
                    ' style the first table uses.
                    If Not IsDBNull(OPRow("DoctorName")) Then
                        strbulder.AppendLine("<td >" & HtmlText(StrConv(CType(OPRow("DoctorName"), String), VbStrConv.ProperCase)) & "</td>")
                    Else
                        strbulder.AppendLine("<td></td>")
                    End If
                    strbulder.AppendLine("<td style='width:5px'></td>")
                    If Not IsDBNull(OPRow("BedNo")) Then
                        strbulder.AppendLine("<td>" & HtmlText(OPRow("BedNo")) & "</td>")
                    Else
                        strbulder.AppendLine("<td></td>")
                    End If
                    strbulder.AppendLine("<td style='width:3px'></td>")
                    strbulder.AppendLine("<td style='text-align:right'>" & Format(Val(OPRow("PreReqAmnt").ToString), decimalformate) & "</td>")
                    strbulder.AppendLine("<td style='width:3px'></td>")
                    ' The approved amount is formatted the same way as the requested amount, so a
                    ' null value shows as 0.
                    strbulder.AppendLine("<td style='text-align:right'>" & Format(Val(OPRow("ApprAmnt").ToString), decimalformate) & "</td>")
                    strbulder.AppendLine("<td style='width:3px'></td>")
                    class2 = "data-ptno='" & HtmlText(OPRow("PatientNo")) & "'"
                    class2 = class2 & "data-ReqNo='" & HtmlText(OPRow("PreReqSlNo")) & "'"
                    class2 = class2 & "data-screen='" & HtmlText(OPRow("PreReqStatus")) & "'"
                    ' Same PLink data attributes as the first table, so client script handles rows
                    ' from both tables alike.
                    strbulder.AppendLine("<td class='PLink' " & class2 & "  style='width:5px'></td>")
                    If (OPRow("PreReqStatus") = "N") Then
                        strbulder.AppendLine("<td><div class='Completed RowLegend' title='Pending'>Pending</div></td>")
                    ElseIf (OPRow("PreReqStatus") = "S") Then
                        strbulder.AppendLine("<td><div class='Consulted RowLegend' title='Sent'>Sent</div></td>")
                    ElseIf (OPRow("PreReqStatus") = "A") Then
                        strbulder.AppendLine("<td><div class='Arrived RowLegend' title='Approved'>Approved</div></td>")
                    ElseIf (OPRow("PreReqStatus") = "R") Then
                        strbulder.AppendLine("<td><div class='Pre-Consult RowLegend' title='Rejected'>Rejected</div></td>")
                    ElseIf (OPRow("PreReqStatus") = "Q") Then
                        strbulder.AppendLine("<td><div class='Pre-Consult RowLegend' title='External Query Asked' style='background:coral !important'>Ext. Query Asked</div></td>")
                    ElseIf (OPRow("PreReqStatus") = "D") Then
                        strbulder.AppendLine("<td><div class='Pre-Consult RowLegend' title='External Query Replied' style='background:aquamarine !important'>Ext. Query Replied</div></td>")
                    ElseIf (OPRow("PreReqStatus") = "I") Then
                        strbulder.AppendLine("<td><div class='Pre-Consult RowLegend' title='Internal Query Asked' style='background:#BEF781 !important'>Int. Query Asked</div></td>")
                    ElseIf (OPRow("PreReqStatus") = "E") Then
                        strbulder.AppendLine("<td><div class='Pre-Consult RowLegend' title='Internal Query Replied' style='background:rgba(88, 77, 252, 0.39) !important'>Int. Query Replied</div></td>")
                    ElseIf (OPRow("PreReqStatus") = "W") Then
                        strbulder.AppendLine("<td><div class='Pre-Consult RowLegend' title='External Query Submitted' style='background: #CCC !important'>Ext. Query Submitted</div></td>")
                    End If
                    strbulder.AppendLine("</tr>")
                Next
                ' The empty-table message spans the 23 header columns of this table.
                If (i = 0) Then
                    strbulder.AppendLine("<tr>")
                    strbulder.AppendLine("<td colspan='23' style='text-align:center'>No  Pre-Approval Requests !</td>")
                    strbulder.AppendLine("</tr>")
                End If
                strbulder.AppendLine("        </tbody></table>")
                strbulder.AppendLine("    </div>")
            End If
            ' Closes the outer container opened before the first section.
            strbulder.AppendLine(" </div>")
            ' The markup is written only once it is complete, so an exception anywhere above
            ' leaves the response without dashboard markup.
            Response.Write(strbulder.ToString())
        Catch ex As Exception
            ' The log entry records the method name, the exception message and the requested raw
            ' URL. The exception is not rethrown, so the caller gets no signal beyond the missing
            ' output.
            objGen.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub
End Class
