' Builds the HTML for a surgery-request dashboard and writes it straight into the page response.
' The single method works out a date range from the caller's text, fetches two sets of surgery
' requests through InsuranceBLL, and renders up to two tables. A two-letter filter code decides
' which tables appear and which rows they hold. Each row shows patient, surgery, payer, doctor,
' ward and date details, an empty action cell carrying data attributes, and a coloured badge
' chosen from the one-letter INS_STATUS code. All markup is buffered in a StringBuilder and
' emitted once at the end, so a failure midway writes nothing and is only logged.
Imports System.Web
Imports System.Text
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Web.Services.Protocols
Imports System.Web.Script.Serialization
Imports System.IO
Imports System.Data.SqlClient
Imports Cylaza.Mediware.CAS
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core

Partial Class InsAjaxRequest
    Inherits System.Web.UI.Page


    ''' <summary>
    ''' Every parameter is optional; with none given it lists status "All" for today only and shows
    ''' both tables. FilterBy is a two-letter code whose first letter doubles as the INS_STATUS
    ''' value that rows are matched against, for example "QS" keeps only rows with status Q.
    ''' fromDate and todate are expected as dd/MM/yyyy text, while TPA, Insurance and Doctor go to
    ''' the data layer unchanged.
    ''' </summary>
    Private Sub INS_DashBoardPSRequestSUR(Optional ByVal Status As String = "All", Optional ByVal TPA As String = "", Optional ByVal Insurance As String = "", Optional ByVal Doctor As String = "", Optional ByVal fromDate As String = "", Optional ByVal todate As String = "", Optional ByVal FilterBy As String = "ALL")
        Dim objSettingBLL As SettingsBLL
        Dim objHosp As HospitalSettingsDto
        Dim objInsBLL As New InsuranceBLL()
        ' Supplies both the date parsing below and the error log used in the Catch block.
        Dim objGenFun As New GenFunction()
        Dim dtSelectedDate As Date
        Dim objMenu As MenuBLL
        Dim dtServiceDate As Date
        Dim dt As DataTable = New DataTable
        Dim dtPending As DataTable = New DataTable
        ' Collects all markup; nothing reaches Response until the Try block reaches its last step.
        Dim sb As New StringBuilder
        ' Serial number shown in the first column; it is reset before each table so both tables
        ' start counting at 1.
        Dim iCount As Integer
        Dim sAge As String
        Dim ActionParam As String = ""
        iCount = 0
        objSettingBLL = New SettingsBLL
        objMenu = New MenuBLL
        Try
            ' Read for WebImagePath, which prefixes the patient photo URLs in both tables.
            objHosp = objSettingBLL.GetHospitalSettings()
            Dim drPending As DataRow
            Dim sRedirectURL As String
            Dim sModule As Object
            Dim sNSubmenu As Object
            Dim sMainMenu As Object
            Dim sURL As Object

            dtPending = New DataTable
            ' An empty or unparseable start date falls back to today, so a bad value narrows the
            ' range instead of failing the request.
            If fromDate = "" Then
                dtSelectedDate = Date.Today
            ElseIf Not (objGenFun.ConvertToDate(fromDate, dtSelectedDate, "dd/MM/yyyy")) Then
                dtSelectedDate = Date.Today
            End If
            ' The end date falls back to the resolved start date, not to today; with no dates
            ' given the range is a single day, today to today.
            If todate = "" Then
                dtServiceDate = dtSelectedDate
            ElseIf Not (objGenFun.ConvertToDate(todate, dtServiceDate, "dd/MM/yyyy")) Then
                dtServiceDate = dtSelectedDate
            End If
            Dim dtTable As DataTable = New DataTable
            ' Looks up the menu entry for patient search; only its first row is used, and each
            ' DBNull column becomes an empty string before concatenation.
            dtTable = objMenu.GetMenuFromUniqId("PATIENT_SEARCH")
            If dtTable.Rows.Count > 0 Then
                sNSubmenu = IIf(IsDBNull(dtTable.Rows(0)("NSUBMENU_ID")) = True, "", dtTable.Rows(0)("NSUBMENU_ID"))
                sModule = IIf(IsDBNull(dtTable.Rows(0)("CMODULE")) = True, "", dtTable.Rows(0)("CMODULE"))
                sMainMenu = IIf(IsDBNull(dtTable.Rows(0)("NMAIN_MENU")) = True, "", dtTable.Rows(0)("NMAIN_MENU"))
                sURL = IIf(IsDBNull(dtTable.Rows(0)("CMENU_URL")) = True, "", dtTable.Rows(0)("CMENU_URL"))
                ' Query string appended to the menu URL, e.g. a CMENU_URL of "x.aspx?a=1" with
                ' submenu 4, main menu 2 and module "INS" gives
                ' "x.aspx?a=1&Nsubmenuid=4&Submenuid=2&Module=INS".
                sRedirectURL = sURL & "&Nsubmenuid=" & sNSubmenu & "&Submenuid=" & sMainMenu & "&Module=" & sModule
            End If
            ' The pending list is requested with "P" prefixed to the status, so the default "All"
            ' is passed as "PAll"; the later surgery list passes Status as given. Both calls share
            ' the same TPA, insurer, doctor and date range.
            dtPending = objInsBLL.GetSurgeryRequests(("P" + Status), "", TPA, Insurance, Doctor, dtSelectedDate, dtServiceDate, "", "")
            ' Outer wrapper around both tables; it is closed after the second table whichever
            ' tables were drawn.
            sb.AppendLine("<div id='DivDashBoardOP' style='width:100%;margin-top: -2%' class='LGShadow' >")
            sb.AppendLine("   	<div id='DivRight1' class='Sidetab' style='display:none'   >Summary Information</div>")
            ' The pending table is drawn for ALL and for the filters PS, IS and ES; any other code
            ' skips it, though its data was already fetched.
            If FilterBy = "PS" Or FilterBy = "ALL" Or FilterBy = "IS" Or FilterBy = "ES" Then
                sb.AppendLine("   <h1>Pending Surgery Request List</h1>")
                sb.AppendLine("   	<div id='DivOutPatListCompleted'  >")
                sb.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblDashBoardPops'>")
                sb.AppendLine("    <thead>")
                sb.AppendLine("      <tr>")
                sb.AppendLine("        <th align='center'>Sl#</th>")
                sb.AppendLine("        <th>Patient ID</th>")
                sb.AppendLine("        <th>Patient Name</th>")
                sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                sb.AppendLine("        <th>Surgery</th>")
                sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                sb.AppendLine("        <th>TPA</th>")
                sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                sb.AppendLine("        <th>Insurance</th>")
                sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                sb.AppendLine("        <th>Doctor</th>")
                sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                sb.AppendLine("        <th>Nursing Station</th>")
                sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                sb.AppendLine("        <th>Surgery Date </th>")
                sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                sb.AppendLine("        <th>Booked Date</th>")
                sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                sb.AppendLine("        <th>Status</th>")
                sb.AppendLine("      </tr>")
                sb.AppendLine("     </thead>")
                sb.AppendLine("     <tbody >")
                iCount = 0


                ' IIf returns Object, so For Each walks either the whole Rows collection for "ALL"
                ' or the DataRow array from Select. Select builds its filter from the first letter
                ' of FilterBy, e.g. "ES" becomes INS_STATUS='E'. IIf evaluates both arguments, so
                ' Select also runs when FilterBy is "ALL", filtering on 'A', but that result is
                ' not used.
                For Each drPending In IIf(FilterBy = "ALL", dtPending.Rows, dtPending.Select("INS_STATUS='" & FilterBy.Substring(0, 1) & "'"))
                    iCount = iCount + 1
                    sb.AppendLine("<tr>")
                    sb.AppendLine("<td>" & iCount & "</td>")
                    ' Each database value written into markup passes through HtmlText, including
                    ' attribute values such as the photo file name and the data attributes further
                    ' down.
                    sb.AppendLine("<td>" & HtmlText(drPending("PatientNo")) & "</td>")
                    sb.AppendLine("<td style='font-weight:bold;vertical-align:middle;text-overflow: ellipsis;max-width: 100px ;' class='PInfoTd' valign='middle'>")
                    ' A null photo falls back to a local placeholder image; otherwise the file
                    ' name is appended to the hospital's web image path under PatientPhoto.
                    If IsDBNull(drPending("PATIENTPHOTO")) Then
                        sb.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                    Else
                        sb.AppendLine("<img src='" + objHosp.WebImagePath + "/PatientPhoto/" & HtmlText(drPending("PATIENTPHOTO")) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                    End If

                    ' Periods are stripped from the salutation before one is added back, so "Mr."
                    ' and "Mr" both render as "Mr. " followed by the name.
                    sb.AppendLine(HtmlText(drPending("SalDesc").ToString.Replace(".", "")) + ". " & HtmlText(drPending("PatientName")) & "</td>")
                    sb.AppendLine("<td style='width:5px'></td>")
                    sAge = ""

                    If Not IsDBNull(drPending("YearAge")) AndAlso drPending("YearAge") > 0 Then
                        sAge = "<span style='color:orangered;'>" & drPending("YearAge") & "</span>" & "Y "
                    End If

                    If Not IsDBNull(drPending("MonthAge")) AndAlso drPending("MonthAge") > 0 Then
                        sAge = sAge & "<span style='color:orangered;'>" & drPending("MonthAge") & "</span>" & "M "
                    End If
                    If Not IsDBNull(drPending("DayAge")) AndAlso drPending("DayAge") > 0 Then
                        sAge = sAge & "<span style='color:orangered;'>" & drPending("DayAge") & "</span>" & "D"
                    End If
                    If Not IsDBNull(drPending("SRC_DESC")) Then
                        ' ProperCase turns "KNEE REPLACEMENT" into "Knee Replacement". A text over
                        ' 20 characters goes whole into the title and the cell shows the first 20
                        ' followed by "..."; a shorter one is shown in full.
                        Dim str As String = StrConv(drPending("SRC_DESC"), VbStrConv.ProperCase)
                        If str.Length > 20 Then
                            sb.AppendLine("<td title='" & HtmlText(StrConv(drPending("SRC_DESC"), VbStrConv.ProperCase)) & "'>" & HtmlText(str.Substring(0, 20)) & "...</td>")
                        Else
                            sb.AppendLine("<td>" & HtmlText(str) & "</td>")
                        End If
                    Else
                        sb.AppendLine("<td style='width:5px'></td>")
                    End If
                    ' Spacer cells between data columns match the blank headers, keeping each data
                    ' cell under its heading.
                    sb.AppendLine("<td style='width:5px'></td>")
                    If Not IsDBNull(drPending("TPA_NAME")) Then
                        Dim str As String = StrConv(drPending("TPA_NAME"), VbStrConv.ProperCase)
                        ' A TPA name over 5 characters shows its first 5 plus "..." and keeps the
                        ' full name in the title; a shorter one is shown in full.
                        If str.Length > 5 Then
                            sb.AppendLine("<td title='" & HtmlText(StrConv(drPending("TPA_NAME"), VbStrConv.ProperCase)) & "'>" & HtmlText(str.Substring(0, 5)) & "...</td>")
                        Else
                            sb.AppendLine("<td>" & HtmlText(str) & "</td>")
                        End If
                    Else
                        sb.AppendLine("<td style='width:5px'></td>")
                    End If
                    sb.AppendLine("<td style='width:5px'></td>")
                    If Not IsDBNull(drPending("INC_DESC")) Then
                        Dim str As String = StrConv(drPending("INC_DESC"), VbStrConv.ProperCase)
                        ' An insurer name over 8 characters shows its first 8 plus "..." and keeps
                        ' the full name in the title; a shorter one is shown in full.
                        If str.Length > 8 Then
                            sb.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;' title='" & HtmlText(StrConv(drPending("INC_DESC"), VbStrConv.ProperCase)) & "'>" & HtmlText(str.Substring(0, 8)) & "...</td>")
                        Else
                            sb.AppendLine("<td>" & HtmlText(str) & "</td>")
                        End If
                    Else
                        sb.AppendLine("<td style='width:5px'></td>")
                    End If
                    sb.AppendLine("<td style='width:5px'></td>")
                    ' Doctor and nursing station names are shown in full and proper-cased, with an
                    ' empty cell when null.
                    If Not IsDBNull(drPending("DOC_NAME")) Then
                        sb.AppendLine("<td>" & HtmlText(StrConv(drPending("DOC_NAME"), VbStrConv.ProperCase)) & "</td>")
                    Else
                        sb.AppendLine("<td></td>")
                    End If
                    sb.AppendLine("<td style='width:5px'></td>")
                    If Not IsDBNull(drPending("NSC_DESC")) Then
                        sb.AppendLine("<td>" & HtmlText(StrConv(drPending("NSC_DESC"), VbStrConv.ProperCase)) & "</td>")
                    Else
                        sb.AppendLine("<td></td>")
                    End If
                    sb.AppendLine("<td style='width:5px'></td>")
                    ' The dates go through StrConv as text, so the cell shows the column's string
                    ' form with each word capitalised.
                    If Not IsDBNull(drPending("TBD_DATE")) Then
                        sb.AppendLine("<td>" & HtmlText(StrConv(drPending("TBD_DATE"), VbStrConv.ProperCase)) & "</td>")
                    Else
                        sb.AppendLine("<td style='width:5px'></td>")
                    End If
                    sb.AppendLine("<td style='width:5px'></td>")
                    If Not IsDBNull(drPending("BKD_DATE")) Then
                        sb.AppendLine("<td>" & HtmlText(StrConv(drPending("BKD_DATE"), VbStrConv.ProperCase)) & "</td>")
                    Else
                        sb.AppendLine("<td style='width:5px'></td>")
                    End If
                    ' ActionParam is rebuilt for each row; it places the patient number, TB_SLNO
                    ' and the status letter as data attributes on an otherwise empty PLink cell.
                    ActionParam = ""
                    ActionParam = "data-ptno='" & HtmlText(drPending("PatientNo")) & "' "
                    ActionParam = ActionParam + "data-Slno='" & HtmlText(drPending("TB_SLNO")) & "' "
                    ActionParam = ActionParam + "data-screen='" & HtmlText(drPending("INS_STATUS")) & "' "
                    sb.AppendLine("<td class='PLink' " + ActionParam + " style='width:5px'></td>")
                    If drPending("INS_STATUS") = "P" Then
                        sb.AppendLine("<td><div class='Completed RowLegend'>Pending</div></td>")
                    ElseIf drPending("INS_STATUS") = "S" Then
                        sb.AppendLine("<td><div class='Consulted RowLegend'>Sent</div></td>")
                    ElseIf drPending("INS_STATUS") = "A" Then
                        sb.AppendLine("<td><div class='Arrived RowLegend'>Approved</div></td>")
                    ElseIf drPending("INS_STATUS") = "R" Then
                        sb.AppendLine("<td><div class='Pre-Consult RowLegend'>Rejected</div></td>")
                    ElseIf drPending("INS_STATUS") = "Q" Then
                        ' In this table the external-query badges reuse the Pre-Consult class,
                        ' whereas the surgery list gives them their own background colours.
                        sb.AppendLine("<td><div title='Ext. Query Asked' class='Pre-Consult RowLegend'>Ext. Query Asked</div></td>")
                    ElseIf drPending("INS_STATUS") = "D" Then
                        sb.AppendLine("<td><div title='Ext. Query Replied' class='Pre-Consult RowLegend'>Ext. Query Replied</div></td>")
                    ElseIf drPending("INS_STATUS") = "I" Then
                        sb.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: #BEF781 !important' title='Internal Query Asked'>Int. Query Asked</div></td>")
                    ElseIf drPending("INS_STATUS") = "E" Then
                        sb.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: rgba(88, 77, 252, 0.39) !important' title='Internal Query Replied'>Int. Query Replied</div></td>")
                    End If
                    sb.AppendLine("</tr>")
                Next
                ' The placeholder row appears only when no row matched the filter; its colspan of
                ' 26 lets the message span every column.
                If iCount = 0 Then
                    sb.AppendLine("<tr>")
                    sb.AppendLine("<td colspan='26' style='text-align:center'>No Pending Surgery Requests !</td>")
                    sb.AppendLine("</tr>")
                End If
                sb.AppendLine("        </tbody></table>")
                sb.AppendLine("    </div>")
            End If
            ' Second fetch, with Status unchanged; it runs even when the filter hides the surgery
            ' list.
            dt = objInsBLL.GetSurgeryRequests(Status, "", TPA, Insurance, Doctor, dtSelectedDate, dtServiceDate, "", "")

            ' The surgery list is drawn for ALL and for SS, AS, RS, QS, DS and WS, so "PS", "IS"
            ' or "ES" show only the pending table and "ALL" shows both.
            If FilterBy = "ALL" Or FilterBy = "SS" Or FilterBy = "AS" Or FilterBy = "RS" Or FilterBy = "QS" Or FilterBy = "DS" Or FilterBy = "WS" Then
                sb.AppendLine("   <h1>Surgery List</h1>")
                sb.AppendLine("   	<div id='DivOutPatListCompleted'  >")
                sb.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblDashBoardPops'>")
                sb.AppendLine("    <thead>")
                sb.AppendLine("      <tr>")
                sb.AppendLine("        <th align='center'>Sl#</th>")
                sb.AppendLine("        <th>Patient ID</th>")
                sb.AppendLine("        <th>Patient Name</th>")
                sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                sb.AppendLine("        <th>Age/Gender</th>")
                sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                sb.AppendLine("        <th>Surgery</th>")
                sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                sb.AppendLine("        <th>Doctor</th>")
                sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                sb.AppendLine("        <th>Nursing Station</th>")
                sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                sb.AppendLine("        <th>Surgery Date </th>")
                sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                sb.AppendLine("        <th>Booked Date</th>")
                sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                sb.AppendLine("        <th>Status</th>")
                sb.AppendLine("      </tr>")
                sb.AppendLine("     </thead>")
                sb.AppendLine("     <tbody >")
                iCount = 0
                ' Same row selection as the pending table, applied to the second result set; "WS",
                ' for example, keeps rows with INS_STATUS='W'.
                For Each drPending In IIf(FilterBy = "ALL", dt.Rows, dt.Select("INS_STATUS='" & FilterBy.Substring(0, 1) & "'"))
                    iCount = iCount + 1
                    sb.AppendLine("<tr>")
                    sb.AppendLine("<td>" & iCount & "</td>")
                    sb.AppendLine("<td>" & HtmlText(drPending("PatientNo")) & "</td>")
                    sb.AppendLine("<td style='font-weight:bold;vertical-align:middle;text-overflow: ellipsis;max-width: 100px;' class='PInfoTd' valign='middle'>")
                    If IsDBNull(drPending("PATIENTPHOTO")) Then
                        sb.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                    Else
                        sb.AppendLine("<img src='" + objHosp.WebImagePath + "/PatientPhoto/" & HtmlText(drPending("PATIENTPHOTO")) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                    End If

                    sb.AppendLine(HtmlText(drPending("SalDesc").ToString.Replace(".", "")) + ". " & HtmlText(drPending("PatientName")) & "</td>")

                    sb.AppendLine("<td style='width:5px'></td>")
                    sAge = ""

                    ' Each age part is added only when non-null and above zero, e.g. 0 years, 3
                    ' months and 12 days give "3M 12D" with each number in an orangered span; if
                    ' all three are zero or null the cell shows only " / " and the gender text.
                    If Not IsDBNull(drPending("YearAge")) AndAlso drPending("YearAge") > 0 Then
                        sAge = "<span style='color:orangered;'>" & drPending("YearAge") & "</span>" & "Y "
                    End If

                    If Not IsDBNull(drPending("MonthAge")) AndAlso drPending("MonthAge") > 0 Then
                        sAge = sAge & "<span style='color:orangered;'>" & drPending("MonthAge") & "</span>" & "M "
                    End If
                    If Not IsDBNull(drPending("DayAge")) AndAlso drPending("DayAge") > 0 Then
                        sAge = sAge & "<span style='color:orangered;'>" & drPending("DayAge") & "</span>" & "D"
                    End If
                    ' Age and the GetGender result for Sex share one cell, separated by " / ".
                    sb.AppendLine("<td>" & sAge & " / " & GetGender(drPending("Sex")) & "</td>")

                    sb.AppendLine("<td style='width:5px'></td>")
                    If Not IsDBNull(drPending("SRC_DESC")) Then
                        Dim str As String = StrConv(drPending("SRC_DESC"), VbStrConv.ProperCase)
                        ' Here long surgery names are cut to 22 characters with no ellipsis, and
                        ' both branches put the full proper-cased text in the title; a
                        ' 30-character name shows only its first 22.
                        If str.Length > 22 Then
                            sb.AppendLine("<td title='" & HtmlText(StrConv(drPending("SRC_DESC"), VbStrConv.ProperCase)) & "'>" & HtmlText(str.Substring(0, 22)) & "</td>")
                        Else
                            sb.AppendLine("<td title='" & HtmlText(StrConv(drPending("SRC_DESC"), VbStrConv.ProperCase)) & "'>" & HtmlText(StrConv(drPending("SRC_DESC"), VbStrConv.ProperCase)) & "</td>")
                        End If
                    Else
                        sb.AppendLine("<td></td>")
                    End If


                    sb.AppendLine("<td style='width:5px'></td>")
                    ' A null doctor, ward or date leaves a narrow empty cell, so the row keeps the
                    ' same column count as a filled one.
                    If Not IsDBNull(drPending("DOC_NAME")) Then
                        sb.AppendLine("<td>" & HtmlText(StrConv(drPending("DOC_NAME"), VbStrConv.ProperCase)) & "</td>")
                    Else
                        sb.AppendLine("<td  style='width:5px'></td>")
                    End If
                    sb.AppendLine("<td style='width:5px'></td>")
                    If Not IsDBNull(drPending("NSC_DESC")) Then
                        sb.AppendLine("<td>" & HtmlText(StrConv(drPending("NSC_DESC"), VbStrConv.ProperCase)) & "</td>")
                    Else
                        sb.AppendLine("<td  style='width:5px'></td>")
                    End If
                    sb.AppendLine("<td style='width:5px'></td>")
                    If Not IsDBNull(drPending("TBD_DATE")) Then
                        sb.AppendLine("<td>" & HtmlText(StrConv(drPending("TBD_DATE"), VbStrConv.ProperCase)) & "</td>")
                    Else
                        sb.AppendLine("<td  style='width:5px'></td>")
                    End If
                    sb.AppendLine("<td style='width:5px'></td>")
                    If Not IsDBNull(drPending("BKD_DATE")) Then
                        sb.AppendLine("<td>" & HtmlText(StrConv(drPending("BKD_DATE"), VbStrConv.ProperCase)) & "</td>")
                    Else
                        sb.AppendLine("<td  style='width:5px'></td>")
                    End If

                    ' The same three data attributes as in the pending table are placed on this
                    ' table's PLink cell.
                    ActionParam = ""
                    ActionParam = "data-ptno='" & HtmlText(drPending("PatientNo")) & "' "
                    ActionParam = ActionParam + "data-Slno='" & HtmlText(drPending("TB_SLNO")) & "' "
                    ActionParam = ActionParam + "data-screen='" & HtmlText(drPending("INS_STATUS")) & "' "
                    sb.AppendLine("<td class='PLink' " + ActionParam + " style='width:5px'></td>")
                    If drPending("INS_STATUS") = "P" Then
                        sb.AppendLine("<td><div class='Completed RowLegend'>Pending</div></td>")
                    ElseIf drPending("INS_STATUS") = "S" Then
                        sb.AppendLine("<td><div class='Consulted RowLegend'>Sent</div></td>")
                    ElseIf drPending("INS_STATUS") = "A" Then
                        sb.AppendLine("<td><div class='Arrived RowLegend'>Approved</div></td>")
                    ElseIf drPending("INS_STATUS") = "R" Then
                        sb.AppendLine("<td><div class='Pre-Consult RowLegend'>Rejected</div></td>")
                    ElseIf drPending("INS_STATUS") = "Q" Then
                        sb.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: coral !important' title='External Query Asked'>Ext. Query Asked</div></td>")
                    ElseIf drPending("INS_STATUS") = "D" Then
                        sb.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: aquamarine !important' title='External Query Replied'>Ext. Query Replied</div></td>")
                    ElseIf drPending("INS_STATUS") = "I" Then
                        sb.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: #BEF781 !important' title='Internal Query Asked'>Int. Query Asked</div></td>")
                    ElseIf drPending("INS_STATUS") = "E" Then
                        sb.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: rgba(88, 77, 252, 0.39) !important' title='Internal Query Replied'>Int. Query Replied</div></td>")
                    ElseIf drPending("INS_STATUS") = "W" Then
                        sb.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: #CCC !important' title='External Query Submitted'>Ext. Query Submitted</div></td>")
                    End If
                    sb.AppendLine("</tr>")
                Next
                ' Empty-list placeholder, shown only when no row matched the filter.
                If iCount = 0 Then
                    sb.AppendLine("<tr>")
                    sb.AppendLine("<td colspan='26' style='text-align:center'>No  Surgery Requests !</td>")
                    sb.AppendLine("</tr>")
                End If
                sb.AppendLine("        </tbody></table>")
                sb.AppendLine("    </div>")
            End If

            ' Closes the outer wrapper opened before the pending table.
            sb.AppendLine(" </div>")

            ' The complete markup is written in one call; if anything above threw, this line is
            ' skipped and the response gets no dashboard markup from this method.
            Response.Write(sb.ToString())
        Catch ex As Exception
            ' The exception is logged with the method name, its message and the raw request URL,
            ' and is not rethrown, so the caller sees no error.
            objGenFun.AddToLogFile(("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , Exception: ") + ex.Message + " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

End Class
