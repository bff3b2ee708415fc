Imports System.IO
Imports Cylaza.Mediware.CAS.Domain
Imports System.Web.Script.Serialization
Imports Cylaza.Mediware.CAS.Core
Imports System.Security
Imports Cylaza.Mediware.CAS.Domain.DoctorBLL
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.Net.Mail
Imports System.Text

Partial Class InsAjaxRequest

    Inherits System.Web.UI.Page

    ''' <summary>
    ''' Writes HTML straight to the response. If ppage is "Insprereq", it writes one table with a
    ''' row per procedure line. Otherwise it writes the pending list, the sent list and a summary
    ''' panel, each shown or hidden by FilterBy. fromDate and todate are read as dd/MM/yyyy.
    ''' </summary>
    Private Sub INS_PSRequestPRO(fromDate As String, todate As String, Optional Status As String = "All", Optional TPA As String = "", Optional Insurance As String = "", Optional Doctor As String = "", Optional ppage As String = "", Optional ptno As String = "", Optional FilterBy As String = "ALL")
        ' sno numbers rows only in the Insprereq table. The pending and sent lists of the
        ' dashboard branch keep their own ApRow counters, and each of those restarts at 0 for its
        ' own list.
        Dim sno As Integer = 0

        ' genFn is created before the Try because it does two jobs. It parses the incoming dates,
        ' and the catch block uses it to write the error log, so it must exist whatever fails
        ' inside the Try.
        Dim genFn As New GenFunction
        ' A single InsuranceBLL instance serves every data call in this method: the weblink, the
        ' period range, both request lists, the per-request detail and mark lookups, and the
        ' approval-file lookup.
        Dim InsuranceBLLobj As New InsuranceBLL
        Dim dtAppointments As New DataTable
        ' Both branches append to this one buffer and neither clears it. The text finally written
        ' is exactly the markup of whichever branch ran.
        Dim sb As New StringBuilder()

        Dim FromdateUn As New Date
        Dim ToDateUn As New Date
        ' Tmp is used only in the dashboard branch. There it builds the data attributes of each
        ' row's PLink cell, and it is reset to "" around each row so nothing carries over.
        Dim Tmp As String = ""
        Dim SetBlobj As SettingsBLL
        Dim HospSetObj As HospitalSettingsDto
        Dim MenuBLLobj As MenuBLL
        Dim PatientBLLobj As PatientBLL
        ' HospSetObj is replaced inside the Try by the result of GetHospitalSettings. Only its
        ' WebImagePath is read, as the prefix of the patient photo URLs in both dashboard lists.
        SetBlobj = New SettingsBLL
        HospSetObj = New HospitalSettingsDto
        MenuBLLobj = New MenuBLL
        PatientBLLobj = New PatientBLL
        ' Empty input and the literal text "undefined" both count as no filter. This also
        ' guarantees FilterBy is non-empty where its first letter is taken below.
        If FilterBy = "" Or FilterBy = "undefined" Then
            FilterBy = "ALL"
        End If

        Try
            HospSetObj = SetBlobj.GetHospitalSettings()
            Dim dtweb As Data.DataTable
            ' Only the first column of the first row is read. Its text becomes weblink, the base
            ' of every approval-file href in the Insprereq table. The dashboard branch also
            ' requires it, but builds no link from it.
            dtweb = InsuranceBLLobj.Getweblink()
            ' A null weblink stops the whole page, since every approval-file link is built on it.
            ' A table with no rows also throws at Rows(0). Either way the catch below logs the
            ' error and nothing is written.
            If IsDBNull(dtweb.Rows(0)(0)) Then
                Throw New Exception("Field HOC_WEB_IMAGEPATH in hospital table is empty")
            End If
            Dim weblink As String = dtweb.Rows(0)(0).ToString()
            ' With no start date, the window starts INC_PERIODRANGE days before today when a range
            ' is configured, and at today otherwise. A supplied start date skips the period-range
            ' lookup entirely.
            If fromDate = "" Then
                FromdateUn = Date.Today
                Dim getinsperiodrange As Data.DataTable
                getinsperiodrange = InsuranceBLLobj.GetInsurancePeriodRange()
                ' The range is used only when at least one row exists and INC_PERIODRANGE is not
                ' null. Otherwise the start date stays at today.
                If (getinsperiodrange.Rows.Count > 0 Or getinsperiodrange.Rows.Count <> 0) AndAlso Not IsDBNull(getinsperiodrange.Rows(0)("INC_PERIODRANGE")) Then
                    ' The outer condition has already ruled out null, so CDbl receives the column
                    ' value itself. A value CDbl cannot convert throws, and the catch then logs it
                    ' and writes nothing. Example: a stored range of 7 gives 7.0.
                    Dim periodRangeDays As Double = CDbl(IIf(IsDBNull(getinsperiodrange.Rows(0)("INC_PERIODRANGE")), "", getinsperiodrange.Rows(0)("INC_PERIODRANGE")))
                    ' dayDifference holds the difference as text and is compared as a number
                    ' below. Example: day 5 with a range of 10 gives "-5", which takes the branch.
                    Dim dayDifference As String = FromdateUn.Day - periodRangeDays
                    ' AddDays handles month and year rollover on its own. Example: the 5th of
                    ' March with a range of 10 gives the 23rd of February in a non-leap year,
                    ' while a range of 0 leaves the start date at today.
                    FromdateUn = FromdateUn.AddDays(-periodRangeDays)
                    If dayDifference < 0 Then
                        ' For a whole-number range, DateAdd on Now lands on the same calendar day
                        ' as the AddDays result above, the 23rd of February in the earlier
                        ' example. The only difference is that it also carries the current time of
                        ' day.
                        Dim today = DateAdd(DateInterval.Day, -periodRangeDays, Now)
                        ' Formatting to dd/MM/yyyy and parsing back drops the time part of Now.
                        ' CDate reads the text using the current culture's date order.
                        FromdateUn = CDate(today.ToString("dd/MM/yyyy"))
                    End If

                End If


            Else
                ' An unparsable start date falls back to today.
                If genFn.ConvertToDate(fromDate, FromdateUn, "dd/MM/yyyy") = False Then
                    FromdateUn = Date.Today
                End If
            End If

            If todate = "" Then
                ToDateUn = Date.Today
            Else
                ' An unparsable end date falls back to the start date, giving a one-day range. An
                ' empty end date means today.
                If genFn.ConvertToDate(todate, ToDateUn, "dd/MM/yyyy") = False Then
                    ToDateUn = FromdateUn
                End If
            End If
            ' The patient filter is normalised here, before any query runs. Every list and every
            ' summary count below therefore uses the same converted number, or "" for no filter.
            If ptno <> "" Then
                ' PatientNumberConvert replaces the caller's value. The zero checks that follow
                ' test the converted text, not what was passed in.
                ptno = PatientBLLobj.PatientNumberConvert(ptno)
                ' A converted patient number of all zeros, in either the 10- or 8-digit form, is
                ' treated as no patient filter. VB string equality treats Nothing as "", so the
                ' earlier comparisons do not throw when ptno is Nothing.
                If ptno = "0000000000" Or ptno Is Nothing Or ptno = "00000000" Then
                    ptno = ""
                End If
            Else
                ' This branch runs when ptno was "" or Nothing, because VB compares Nothing as
                ' equal to "". Setting it to "" means both cases reach the queries as the same
                ' empty filter.
                ptno = ""
            End If
            genFn.ConvertToDate(fromDate, FromdateUn, "dd/MM/yyyy")
            genFn.ConvertToDate(todate, ToDateUn, "dd/MM/yyyy")
            Dim dtmenu As New DataTable
            Dim urlmenu As String
            ' Only the first row of the PATIENT_SEARCH menu lookup is used. It supplies the page
            ' and menu parameters that begin every View Patient Record link in both dashboard
            ' lists.
            dtmenu = MenuBLLobj.GetMenuFromUniqId("PATIENT_SEARCH")
            If dtmenu.Rows.Count > 0 Then
                ' Null menu columns become "", so the URL built below still carries every key,
                ' just with an empty value. Example: a null NSUBMENU_ID with NMAIN_MENU 3 gives
                ' "&Nsubmenuid=&Submenuid=3".
                Dim subm As Object = IIf(IsDBNull(dtmenu.Rows(0)("NSUBMENU_ID")), "", dtmenu.Rows(0)("NSUBMENU_ID"))
                Dim modl As Object = IIf(IsDBNull(dtmenu.Rows(0)("CMODULE")), "", dtmenu.Rows(0)("CMODULE"))
                Dim msubm As Object = IIf(IsDBNull(dtmenu.Rows(0)("NMAIN_MENU")), "", dtmenu.Rows(0)("NMAIN_MENU"))
                Dim murl As Object = IIf(IsDBNull(dtmenu.Rows(0)("CMENU_URL")), "", dtmenu.Rows(0)("CMENU_URL"))
                ' Example: CMENU_URL "m.aspx?x=1", NSUBMENU_ID 12, NMAIN_MENU 3 and CMODULE "INS"
                ' give "m.aspx?x=1&Nsubmenuid=12&Submenuid=3&Module=INS". With no menu row,
                ' urlmenu stays Nothing and the record links below begin at "&Access=S".
                urlmenu = murl & "&Nsubmenuid=" & subm & "&Submenuid=" & msubm & "&Module=" & modl
            End If


            ' Insprereq mode renders a single flat table of procedure lines, with no summary panel
            ' and no FilterBy handling. It is also the only mode that passes "Insprereq" as the
            ' mode argument of the list query.
            If ppage = "Insprereq" Then
                Dim dtInspreqlist As New DataTable
                ' dtReqdtls holds the detail lines of the request being drawn. It is replaced on
                ' each pass of the request loop and serves two purposes: the test that skips
                ' requests without matching lines, and the procedure cells themselves.
                Dim dtReqdtls As New DataTable
                ' dtappfile holds the INS_MARK lookup, which runs only for requests whose
                ' INC_CLOSE is S or Y.
                Dim dtappfile As New DataTable
                ' dt holds the approval files of the current request. It is fetched at most once
                ' per shown request, while its first procedure line is being drawn.
                Dim dt As New DataTable
                ' apfile holds the INS_MARK of the detail row currently being tallied and is
                ' overwritten on every pass of the tally loop.
                Dim apfile As String = ""
                ' Insurance is passed on as "" when Nothing, so the query call never receives
                ' Nothing for it.
                If Insurance Is Nothing Then
                    Insurance = ""
                End If

                ' The list is fetched with Status "ALL", so this mode's Status filter acts only
                ' through the detail lookup below.
                dtInspreqlist = InsuranceBLLobj.GetProcedureRequests(FromdateUn, ToDateUn, "ALL", "Insprereq", TPA, Insurance, Doctor, ptno, "ALL")


                ' The wrapper ids DivDashBoardOP and DivOutPatListPending are the same ones the
                ' dashboard mode emits. This table's id, tblInsOpWaiting, differs from the
                ' dashboard's tblOpWaiting, so scripts keyed to one table id do not match the
                ' other.
                sb.AppendLine("<div id='DivDashBoardOP' class='' style='' >")
                sb.AppendLine("   	<div id='DivRight1' class='Sidetab' style='display:none'   >Summary Information</div>")
                sb.AppendLine("   	<div id='DivOutPatListPending'>")
                sb.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='0' class='CommonTable' id='tblInsOpWaiting'>")
                sb.AppendLine("    <thead>")
                sb.AppendLine("      <tr>")
                ' The 19 headers split into 8 request columns, filled once per request, and 11
                ' procedure columns, filled once per detail line. The padding rows written for
                ' later procedure lines depend on this 8 and 11 split.
                sb.AppendLine("        <th style='width:2%;text-align:center'>Sl#</th>")
                sb.AppendLine("        <th style='width:5%;'>Policy/Card No.</th>")
                sb.AppendLine("        <th style='width:5%;padding-right: 2%;'>Patient ID</th>")
                sb.AppendLine("        <th style='width:5%;'>Patient Name</th>")
                sb.AppendLine("        <th style='width:5%;'>TPA</th>")
                sb.AppendLine("        <th style='width:5%;'>Insurance</th>")
                sb.AppendLine("        <th style='width:5%;'>Req. Date</th>")
                sb.AppendLine("        <th style='width:5%;'>Status</th>")
                sb.AppendLine("        <th style='width:5%;'>Procedure</th>")
                sb.AppendLine("        <th style='width:5%;'>Qty</th>")
                sb.AppendLine("        <th style='width:5%;text-align:right;'>Rate</th>")
                sb.AppendLine("        <th style='width:5%;  padding-right: 2%;'>Discount</th>")
                sb.AppendLine("        <th style='width:5%;  padding-right: 2%;'>NetAmount</th>")
                sb.AppendLine("        <th style='width:5%;'>Proc.Status</th>")
                sb.AppendLine("        <th style='width:5%; padding-right: 1%;'>Appr/Rej Date</th>")
                sb.AppendLine("        <th style='width:5%; padding-right: 1%;'>Appr Code</th>")
                sb.AppendLine("        <th style='width:5%; padding-right: 1%;'>App.Exp. Date</th>")
                sb.AppendLine("        <th style='width:5%; padding-right: 1%;'>Remark</th>")
                sb.AppendLine("        <th style='width:5%; '>Approval File</th>")
                sb.AppendLine("      </tr>")
                sb.AppendLine("    </thead>")
                sb.AppendLine("    <tbody>")
                ' With no requests, or none surviving the detail filter, the body is left empty
                ' with no placeholder row.
                If dtInspreqlist.Rows.Count > 0 Then
                    ' Requests are drawn in the order the list query returns them. Every column
                    ' read inside the loop goes through the index slm, while the visible numbering
                    ' uses sno.
                    For slm As Integer = 0 To dtInspreqlist.Rows.Count - 1
                        ' Status is applied here, per request, rather than in the list query. A
                        ' request with no detail rows for that Status is skipped entirely. sno
                        ' counts only shown requests, so numbering has no gaps.
                        dtReqdtls = InsuranceBLLobj.GetProcedureDetails_pro(dtInspreqlist.Rows(slm)("INC_SLNO").ToString(), Status, "N")
                        If dtReqdtls.Rows.Count > 0 Then
                            sno += 1
                            sb.AppendLine("      <tr>")
                            sb.AppendLine("      <td style='width:2%;text-align:center'>" & sno & "</td>")
                            ' ProperCase is applied even to identifiers here. Letters in a policy
                            ' or patient number are lower-cased except at the start of a word, so
                            ' "ABC12" shows as "Abc12". A null value becomes "".
                            sb.AppendLine("      <td style='width:5%;'>" & HtmlText(IIf(IsDBNull(dtInspreqlist.Rows(slm)("INS_POLICYNO")), "", StrConv(dtInspreqlist.Rows(slm)("INS_POLICYNO").ToString(), VbStrConv.ProperCase))) & "</td>")
                            sb.AppendLine("      <td style='width:5%;'>" & HtmlText(IIf(IsDBNull(dtInspreqlist.Rows(slm)("PatientNo")), "", StrConv(dtInspreqlist.Rows(slm)("PatientNo").ToString(), VbStrConv.ProperCase))) & "</td>")

                            ' The name cell is left open so the VIP icon below lands inside it.
                            ' The cell is closed after the icon.
                            sb.AppendLine("      <td style='width:5%;text-overflow: ellipsis;max-width: 110px;' title='" & HtmlText(IIf(IsDBNull(dtInspreqlist.Rows(slm)("PTC_PTNAME")), "", StrConv(dtInspreqlist.Rows(slm)("PTC_PTNAME").ToString(), VbStrConv.ProperCase))) & "'>" & HtmlText(IIf(IsDBNull(dtInspreqlist.Rows(slm)("PTC_PTNAME")), "", StrConv(dtInspreqlist.Rows(slm)("PTC_PTNAME").ToString(), VbStrConv.ProperCase))))

                            ' ProperCase turns "VI", "vi" or "Vi" into "Vi", and "VV" into "Vv".
                            ' This lets the comparison ignore the stored case.
                            Dim VIPType = IIf(IsDBNull(dtInspreqlist.Rows(slm)("PType")), "", StrConv(dtInspreqlist.Rows(slm)("PType").ToString(), VbStrConv.ProperCase))
                            If VIPType = "Vi" Then
                                sb.AppendLine(" <img src='../Img/vip.png' title='' style=' '>")
                            ElseIf VIPType = "Vv" Then
                                sb.AppendLine(" <img src='../Img/vvip.png' title='' style=' '>")
                            End If

                            sb.AppendLine("</td>")
                            sb.AppendLine("      <td style='width:5%;'>" & HtmlText(IIf(IsDBNull(dtInspreqlist.Rows(slm)("TPA_NAME")), "", StrConv(dtInspreqlist.Rows(slm)("TPA_NAME").ToString(), VbStrConv.ProperCase))) & "</td>")
                            ' The insurance name gets the same null-to-"" mapping and proper
                            ' casing as the TPA name. The text is repeated in the title, so the
                            ' full name appears on hover when the 60px cell cuts it short.
                            sb.AppendLine("      <td style='width:5%;text-overflow: ellipsis;max-width: 60px;' title='" & HtmlText(IIf(IsDBNull(dtInspreqlist.Rows(slm)("INC_DESC")), "", StrConv(dtInspreqlist.Rows(slm)("INC_DESC").ToString(), VbStrConv.ProperCase))) & "'>" & HtmlText(IIf(IsDBNull(dtInspreqlist.Rows(slm)("INC_DESC")), "", StrConv(dtInspreqlist.Rows(slm)("INC_DESC").ToString(), VbStrConv.ProperCase))) & "</td>")
                            ' INS_DATE is turned into text with ToString before proper casing. If
                            ' the column holds a date, the text follows the server's culture
                            ' rather than the dd/MM/yyyy format used for the inputs.
                            sb.AppendLine("      <td style='width:5%;'> " & HtmlText(IIf(IsDBNull(dtInspreqlist.Rows(slm)("INS_DATE")), "", StrConv(dtInspreqlist.Rows(slm)("INS_DATE").ToString(), VbStrConv.ProperCase))) & "</td>")
                            ' These flags are declared inside the loop, so they restart at 0 for
                            ' every request row.
                            Dim PricePType_Y As Integer = 0
                            Dim PricePType_N As Integer = 0
                            Dim PricePType_R As Integer = 0
                            ' A null INC_CLOSE is mapped to "" and so matches none of the status
                            ' codes below.
                            If IIf(IsDBNull(dtInspreqlist.Rows(slm)("INC_CLOSE")), "", dtInspreqlist.Rows(slm)("INC_CLOSE")) = "N" Then
                                ' A request that has not been sent gets its label without any
                                ' detail lookup.
                                sb.AppendLine("<td style='width:5%;text-align:left;'> Not Sent </td>")
                            ElseIf IIf(IsDBNull(dtInspreqlist.Rows(slm)("INC_CLOSE")), "", dtInspreqlist.Rows(slm)("INC_CLOSE")) = "S" Then
                                ' This second lookup is passed the fixed list "Y,N,R" where the
                                ' detail query received Status. The label is therefore computed
                                ' from the marks this call returns, not from the Status-filtered
                                ' lines shown in the procedure cells.
                                dtappfile = InsuranceBLLobj.GetProcedureDetails(IIf(IsDBNull(dtInspreqlist.Rows(slm)("INC_SLNO")), "", dtInspreqlist.Rows(slm)("INC_SLNO")), "Y,N,R", "N")
                                For drMarkCount As Integer = 0 To dtappfile.Rows.Count - 1
                                    apfile = IIf(IsDBNull(dtappfile.Rows(drMarkCount)("INS_MARK")), "", dtappfile.Rows(drMarkCount)("INS_MARK").ToString())
                                    If apfile = "Y" Then
                                        PricePType_Y = 1
                                    ElseIf apfile = "N" Then
                                        PricePType_N = 1
                                    ElseIf apfile = "R" Then
                                        PricePType_R = 1
                                    End If
                                Next
                                ' Each flag is 1 if at least one detail row carries that INS_MARK,
                                ' so the count of each mark does not matter. Y with N (with or
                                ' without R) shows Partialy Approved. Y with R, or R alone, shows
                                ' Completed(R). Y alone shows Completed(F). N with R shows
                                ' Partialy Rejected. N alone, or no detail rows, shows Sent.
                                ' Example: marks Y, Y, R set Y=1, N=0, R=1, which shows
                                ' Completed(R).
                                If (PricePType_Y = 1 And PricePType_N = 1 And PricePType_R = 1) Or (PricePType_Y = 1 And PricePType_N = 1 And PricePType_R = 0) Then
                                    sb.AppendLine("<td style='width:5%;text-align:left;' title='Partialy Approved/Pending/Rejected'> Partialy Approved </td>")
                                ElseIf (PricePType_Y = 1 And PricePType_N = 0 And PricePType_R = 1) Or (PricePType_Y = 0 And PricePType_N = 0 And PricePType_R = 1) Then
                                    sb.AppendLine("<td style='width:5%;text-align:left;' title='Partially Approved&PartiallyRejected or fully Rejected'> Completed(R) </td>")
                                ElseIf PricePType_Y = 1 And PricePType_N = 0 And PricePType_R = 0 Then
                                    sb.AppendLine("<td style='width:5%;text-align:left;' title='Fully Approved'> Completed(F) </td>")
                                ElseIf PricePType_Y = 0 And PricePType_N = 1 And PricePType_R = 1 Then
                                    sb.AppendLine("<td style='width:5%;text-align:left;' title='Partialy Pending/Rejected'> Partialy Rejected </td>")
                                Else
                                    sb.AppendLine("<td style='width:5%;text-align:left;' title='Sent'> Sent </td>")
                                End If
                            ElseIf IIf(IsDBNull(dtInspreqlist.Rows(slm)("INC_CLOSE")), "", dtInspreqlist.Rows(slm)("INC_CLOSE")) = "Y" Then

                                ' Clear empties the table left over from an earlier S or Y
                                ' request. The variable is then pointed at this request's fresh
                                ' result.
                                dtappfile.Clear()
                                ' The Y branch repeats the S branch's tally and label rules
                                ' exactly. A request closed with Y can still be labelled Partialy
                                ' Approved, Partialy Rejected or Sent when its lines' marks give
                                ' that combination.
                                dtappfile = InsuranceBLLobj.GetProcedureDetails(IIf(IsDBNull(dtInspreqlist.Rows(slm)("INC_SLNO")), "", dtInspreqlist.Rows(slm)("INC_SLNO")), "Y,N,R", "N")
                                For drMarkCount As Integer = 0 To dtappfile.Rows.Count - 1
                                    apfile = IIf(IsDBNull(dtappfile.Rows(drMarkCount)("INS_MARK")), "", dtappfile.Rows(drMarkCount)("INS_MARK").ToString())
                                    If apfile = "Y" Then
                                        PricePType_Y = 1
                                    ElseIf apfile = "N" Then
                                        PricePType_N = 1
                                    ElseIf apfile = "R" Then
                                        PricePType_R = 1
                                    End If
                                Next
                                If (PricePType_Y = 1 And PricePType_N = 1 And PricePType_R = 1) Or (PricePType_Y = 1 And PricePType_N = 1 And PricePType_R = 0) Then
                                    sb.AppendLine("<td style='width:5%;text-align:left;' title='Partialy Approved/Pending/Rejected'> Partialy Approved </td>")
                                ElseIf (PricePType_Y = 1 And PricePType_N = 0 And PricePType_R = 1) Or (PricePType_Y = 0 And PricePType_N = 0 And PricePType_R = 1) Then
                                    sb.AppendLine("<td style='width:5%;text-align:left;' title='Partially Approved&PartiallyRejected or fully Rejected'> Completed(R) </td>")
                                ElseIf PricePType_Y = 1 And PricePType_N = 0 And PricePType_R = 0 Then
                                    sb.AppendLine("<td style='width:5%;text-align:left;' title='Fully Approved'> Completed(F) </td>")
                                ElseIf PricePType_Y = 0 And PricePType_N = 1 And PricePType_R = 1 Then
                                    sb.AppendLine("<td style='width:5%;text-align:left;' title='Partialy Pending/Rejected'> Partialy Rejected </td>")
                                Else
                                    sb.AppendLine("<td style='width:5%;text-align:left;' title='Sent'> Sent </td>")
                                End If

                            ElseIf IIf(IsDBNull(dtInspreqlist.Rows(slm)("INC_CLOSE")), "", dtInspreqlist.Rows(slm)("INC_CLOSE")) = "R" Then
                                ' Codes R, Q, D, I, E and W map straight to fixed labels and need
                                ' no detail lookup. The three Y/N/R flags stay 0 for these rows.
                                sb.AppendLine("<td style='width:5%;text-align:left;'> Rejected </td>")
                            ElseIf IIf(IsDBNull(dtInspreqlist.Rows(slm)("INC_CLOSE")), "", dtInspreqlist.Rows(slm)("INC_CLOSE")) = "Q" Then
                                sb.AppendLine("<td style='width:5%;text-align:left;'> Ext. Query Asked </td>")
                            ElseIf IIf(IsDBNull(dtInspreqlist.Rows(slm)("INC_CLOSE")), "", dtInspreqlist.Rows(slm)("INC_CLOSE")) = "D" Then
                                sb.AppendLine("<td style='width:5%;text-align:left;'> Ext. Query Replied </td>")
                            ElseIf IIf(IsDBNull(dtInspreqlist.Rows(slm)("INC_CLOSE")), "", dtInspreqlist.Rows(slm)("INC_CLOSE")) = "I" Then
                                sb.AppendLine("<td style='width:5%;text-align:left;'> Int. Query Asked </td>")
                            ElseIf IIf(IsDBNull(dtInspreqlist.Rows(slm)("INC_CLOSE")), "", dtInspreqlist.Rows(slm)("INC_CLOSE")) = "E" Then
                                sb.AppendLine("<td style='width:5%;text-align:left;'> Int. Query Replied </td>")
                            ElseIf IIf(IsDBNull(dtInspreqlist.Rows(slm)("INC_CLOSE")), "", dtInspreqlist.Rows(slm)("INC_CLOSE")) = "W" Then
                                sb.AppendLine("<td style='width:5%;text-align:left;'> Ext. Query Submitted </td>")
                            End If
                            ' Market is declared inside the request loop, so it restarts at 0 for
                            ' each shown request. Each request therefore gets its own
                            ' approval-file lookup and its own filled cell.
                            Dim Market As Integer = 0
                            ' The first procedure line shares the request's row. Each later line
                            ' closes that row and opens a new one padded with eight empty cells.
                            ' These stand in for Sl#, policy, patient ID, name, TPA, insurance,
                            ' request date and status, so the procedure columns stay under their
                            ' headers.
                            For ki As Integer = 0 To dtReqdtls.Rows.Count - 1
                                If ki <> 0 Then
                                    sb.AppendLine("      </tr>")
                                    sb.AppendLine("      <tr>")
                                    sb.AppendLine("      <td style='width:5%;text-align:left'></td>")
                                    sb.AppendLine("      <td style='width:5%;'></td>")
                                    sb.AppendLine("      <td style='width:5%;'></td>")
                                    sb.AppendLine("      <td style='width:5%;'></td>")
                                    sb.AppendLine("      <td style='width:5%;'></td>")
                                    sb.AppendLine("      <td style='width:5%;'></td>")
                                    sb.AppendLine("      <td style='width:5%;'></td>")
                                    sb.AppendLine("      <td style='width:5%;'></td>")
                                End If
                                ' The procedure description is cut to 100px by the cell style. The
                                ' title repeats the full proper-cased text so it shows on hover.
                                sb.AppendLine("      <td style='width:5%;text-overflow: ellipsis;max-width: 100px;' title='" & HtmlText(IIf(IsDBNull(dtReqdtls.Rows(ki)("PDC_DESC")), "", StrConv(dtReqdtls.Rows(ki)("PDC_DESC").ToString(), VbStrConv.ProperCase))) & "'>" & HtmlText(IIf(IsDBNull(dtReqdtls.Rows(ki)("PDC_DESC")), "", StrConv(dtReqdtls.Rows(ki)("PDC_DESC").ToString(), VbStrConv.ProperCase))) & "</td>")
                                ' Quantity is written as stored. Unlike the money columns that
                                ' follow, it is neither proper-cased nor passed through Format.
                                sb.AppendLine("      <td style='width:5%;'>" & HtmlText(IIf(IsDBNull(dtReqdtls.Rows(ki)("PRN_QTY")), "", dtReqdtls.Rows(ki)("PRN_QTY").ToString())) & "</td>")
                                ' Val reads only a leading number and accepts only '.' as the
                                ' decimal separator. A null rate becomes "0" before formatting
                                ' with decimalformate.
                                sb.AppendLine("      <td style='width:5%;text-align:right;'>" & Format(Val(IIf(IsDBNull(dtReqdtls.Rows(ki)("SCN_OPRATE")), "0", dtReqdtls.Rows(ki)("SCN_OPRATE").ToString())), decimalformate) & "</td>")
                                ' The Discount column reads SCN_DISCOUNTPER and formats it with
                                ' decimalformate, the same as the amounts. The formatted numbers
                                ' go into the cells without HtmlText, unlike the text columns.
                                sb.AppendLine("      <td style='width:5%;text-align:right; padding-right: 2%;'>" & Format(Val(IIf(IsDBNull(dtReqdtls.Rows(ki)("SCN_DISCOUNTPER")), "0", dtReqdtls.Rows(ki)("SCN_DISCOUNTPER").ToString())), decimalformate) & "</td>")
                                ' Val stops at the first character it cannot read as part of a
                                ' number. Example: "1250.5" gives 1250.5, while "1,250.50" gives
                                ' 1, because the comma ends the number.
                                sb.AppendLine("      <td style='width:5%;text-align:right; padding-right: 2%;'>" & Format(Val(IIf(IsDBNull(dtReqdtls.Rows(ki)("NetAmnt")), "0", dtReqdtls.Rows(ki)("NetAmnt").ToString())), decimalformate) & "</td>")
                                ' A null procedure status is shown as "0" rather than blank.
                                sb.AppendLine("      <td style='width:5%;text-align:left; padding-right: 2%;'>" & HtmlText(StrConv(IIf(IsDBNull(dtReqdtls.Rows(ki)("Status")), "0", dtReqdtls.Rows(ki)("Status").ToString()), VbStrConv.ProperCase)) & "</td>")
                                ' The approval date, approval code and expiry date are each
                                ' written as text. A null value becomes "", and the result is then
                                ' proper-cased and HTML-encoded.
                                sb.AppendLine("      <td style='width:5%;text-align:left; padding-right: 2%;'>" & HtmlText(StrConv(IIf(IsDBNull(dtReqdtls.Rows(ki)("INS_APPDATE")), "", dtReqdtls.Rows(ki)("INS_APPDATE").ToString()), VbStrConv.ProperCase)) & "</td>")
                                sb.AppendLine("      <td style='width:5%;text-align:left; padding-right: 2%;'>" & HtmlText(StrConv(IIf(IsDBNull(dtReqdtls.Rows(ki)("approvalcode")), "", dtReqdtls.Rows(ki)("approvalcode").ToString()), VbStrConv.ProperCase)) & "</td>")
                                sb.AppendLine("      <td style='width:5%;text-align:left; padding-right: 2%;'>" & HtmlText(StrConv(IIf(IsDBNull(dtReqdtls.Rows(ki)("INS_EXPDATE")), "", dtReqdtls.Rows(ki)("INS_EXPDATE").ToString()), VbStrConv.ProperCase)) & "</td>")
                                ' The remark is cut to 100px by the cell style and repeated in the
                                ' title for hover. Both copies are proper-cased, with null mapped
                                ' to "".
                                sb.AppendLine("      <td style='width:5%;text-overflow: ellipsis;max-width: 100px;' title='" & HtmlText(IIf(IsDBNull(dtReqdtls.Rows(ki)("procremarks")), "", StrConv(dtReqdtls.Rows(ki)("procremarks").ToString(), VbStrConv.ProperCase))) & "'>" & HtmlText(StrConv(IIf(IsDBNull(dtReqdtls.Rows(ki)("procremarks")), "", dtReqdtls.Rows(ki)("procremarks").ToString()), VbStrConv.ProperCase)) & "</td>")
                                ' Market limits the approval-file lookup and its links to the
                                ' first procedure line of a request. Later lines get an empty cell
                                ' so the column count stays the same.
                                If Market = 0 Then
                                    ' Files are looked up by the request's inc_slno within the
                                    ' same date window as the list query, with "" passed as the
                                    ' last argument. The lookup runs once per shown request, not
                                    ' once per procedure line.
                                    dt = InsuranceBLLobj.GetApproveFile_detl(dtInspreqlist.Rows(slm)("inc_slno"), FromdateUn, ToDateUn, "")
                                    sb.AppendLine("<td style='width:5%;'>")
                                    If dt.Rows.Count > 0 Then
                                        For kk As Integer = 0 To dt.Rows.Count - 1
                                            ' Rows with a null IDC_FILEPATH produce no link. The
                                            ' cell can therefore be empty even when the lookup
                                            ' returned rows.
                                            If Not IsDBNull(dt.Rows(kk)("IDC_FILEPATH")) Then
                                                ' A missing PatientFileFolder key falls back to
                                                ' "PatientDocs/". A key present but empty drops the
                                                ' folder segment. Any other value gets a trailing
                                                ' slash. Example: weblink W, setting "Docs", patient
                                                ' P1 and file f.pdf give
                                                ' W/Docs/P1/ProcedureRequest/f.pdf.
                                                Dim source As String = System.Configuration.ConfigurationManager.AppSettings("PatientFileFolder")
                                                If IsNothing(source) Then
                                                    source = "PatientDocs/"
                                                ElseIf String.IsNullOrEmpty(source) Then
                                                    source = ""
                                                Else
                                                    source = source & "/"
                                                End If
                                                ' The whole href, including weblink and the stored
                                                ' file path, goes through HTML encoding only; it is
                                                ' not URL-encoded. The file name is also shown as
                                                ' the icon's tooltip.
                                                sb.AppendLine("<a id='_a_claim' runat='server' href='" & HtmlText(weblink & "/" & source & dtInspreqlist.Rows(slm)("PatientNo") & "/ProcedureRequest/" & dt.Rows(kk)("IDC_FILEPATH")) & "' target='_blank'><img src='../img/attach_grey.png' title='" & HtmlText(dt.Rows(kk)("IDC_FILEPATH")) & "' style='width:20px'></a>")
                                            End If
                                        Next
                                    End If
                                    ' The cell is closed even when no link was written, so every
                                    ' row has the same number of cells.
                                    sb.AppendLine("</td>")
                                    ' Setting Market here sends every later procedure line of the
                                    ' same request to the empty-cell branch below.
                                    Market = 1
                                Else
                                    sb.AppendLine("      <td style='width:5%;'></td>")
                                End If


                            Next
                            ' This closes the row of the last procedure line. The first line's row
                            ' was opened together with the request columns, and each later line's
                            ' row was opened inside the loop.
                            sb.AppendLine("      </tr>")
                        End If
                    Next
                End If
                ' The body, the table and both wrapper divs are closed even when no request was
                ' drawn. An empty result therefore still yields a complete table with its headers.
                sb.AppendLine("    </tbody>")
                sb.AppendLine("</table>")
                sb.AppendLine("</div>")
                sb.AppendLine("</div>")

            Else
                Dim dtpSentPrereq As New DataTable
                ' The pending list is fetched with Status prefixed by "P", so the default "All"
                ' becomes "PAll", and with an empty mode argument. The sent list further down
                ' passes Status unchanged, with mode "All" and "S" as the last argument.
                dtAppointments = InsuranceBLLobj.GetProcedureRequests(FromdateUn, ToDateUn, "P" & Status, "", TPA, Insurance, Doctor, ptno, "ALL")
                ' The dashboard wrapper reuses the id DivDashBoardOP but adds the LGShadow class,
                ' which the Insprereq wrapper does not have.
                sb.AppendLine("<div id='DivDashBoardOP' class='LGShadow' >")
                sb.AppendLine("   	<div id='DivRight1' class='Sidetab' style='display:none'   >Summary Information</div>")
                ' The pending table appears only for FilterBy NP, IP, EP or ALL. Any other value
                ' leaves it out entirely, including its heading and maximise icon, although its
                ' data is still fetched for the summary.
                If FilterBy = "NP" Or FilterBy = "ALL" Or FilterBy = "IP" Or FilterBy = "EP" Then
                    sb.AppendLine("   <h1>Pending Procedure Request List <img id='btnMaxMinOpPendingList' src='../img/Maximize16.png' class='NewButton' style='width:10px;height:10px;float:right;  margin-top: 5px;margin-right: 3px;' title='Maximize'> </h1>")
                    ' When only this list is shown (FilterBy is not "ALL"), its container is given
                    ' nearly the full height.
                    sb.AppendLine("   	<div id='DivOutPatListPending' name='PP' " & IIf(FilterBy = "ALL", "", "style='height:92% !important;'") & " >")
                    ' Each blank &nbsp; header sits over a narrow spacer cell or icon cell that
                    ' every row writes, so the data cells stay under their titles.
                    sb.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblOpWaiting'>")
                    sb.AppendLine("    <thead>")
                    sb.AppendLine("      <tr>")
                    sb.AppendLine("        <th align='center'>Sl#</th>")
                    sb.AppendLine("        <th>Policy/Card No</th>")
                    sb.AppendLine("        <th>Patient ID</th>")
                    sb.AppendLine("        <th>Patient Name</th>")
                    sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    sb.AppendLine("        <th>Type</th>")
                    sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    sb.AppendLine("        <th>TPA</th>")
                    sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    sb.AppendLine("        <th>Insurance</th>")
                    sb.AppendLine("        <th>Doctor</th>")
                    sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    sb.AppendLine("        <th>Req. Date </th>")
                    sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    sb.AppendLine("        <th>Priority</th>")
                    sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    sb.AppendLine("        <th>Status</th>")
                    sb.AppendLine("        <th>Info</th>")
                    sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    sb.AppendLine("      </tr>")
                    sb.AppendLine("     </thead>")
                    sb.AppendLine("     <tbody >")
                    ' ApRow counts the rows actually drawn. It numbers them, and if it is still 0
                    ' after the loop, the placeholder row is written.
                    Dim ApRow As Integer = 0
                    ' FilterBy always has at least one character here, because empty and
                    ' "undefined" values were replaced with "ALL" earlier. Its first letter is
                    ' used as the INC_CLOSE code, so "NP" keeps rows with 'N' and "IP" keeps rows
                    ' with 'I'. IIf evaluates both arms, so Select also runs for "ALL" and looks
                    ' for code 'A'. The Object that IIf returns is enumerated late-bound, whether
                    ' it is a DataRowCollection or a DataRow array.
                    For Each AppRows As DataRow In IIf(FilterBy = "ALL", dtAppointments.Rows, dtAppointments.Select("INC_CLOSE='" & FilterBy.Substring(0, 1) & "'"))
                        ApRow = ApRow + 1
                        sb.AppendLine("<tr>")
                        sb.AppendLine("<td>" & ApRow & "</td>")
                        ' A null policy number still writes an empty cell, so the columns stay
                        ' aligned.
                        If Not IsDBNull(AppRows("INS_POLICYNO")) Then
                            sb.AppendLine("<td>" & HtmlText(AppRows("INS_POLICYNO")) & "</td>")
                        Else
                            sb.AppendLine("<td></td>")
                        End If
                        sb.AppendLine("<td>" & HtmlText(IIf(IsDBNull(AppRows("PatientNo")), "", AppRows("PatientNo"))) & "</td>")
                        ' The patient photo, salutation and name share this one cell. It is closed
                        ' only after VIPType has been read.
                        sb.AppendLine("<td style='font-weight:bold;vertical-align:middle;text-overflow: ellipsis;max-width: 150px;' class='PInfoTd' valign='middle'>")
                        If IsDBNull(AppRows("PATIENTPHOTO")) Then
                            sb.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                        Else
                            ' The photo URL is WebImagePath, then "/PatientPhoto/", then the
                            ' stored file name. Example: W and p1.jpg give W/PatientPhoto/p1.jpg,
                            ' HTML-encoded for the attribute.
                            sb.AppendLine("<img src='" & HtmlText(HospSetObj.WebImagePath & "/PatientPhoto/" & IIf(IsDBNull(AppRows("PATIENTPHOTO")), "", AppRows("PATIENTPHOTO"))) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                        End If

                        ' Dots are stripped from the salutation before one is appended, so "Mr."
                        ' and "Mr" both render as "Mr. Name".
                        sb.AppendLine(HtmlText(AppRows("SalDesc").ToString().Replace(".", "") & ". " & IIf(IsDBNull(AppRows("PatientName")), "", AppRows("PatientName"))))
                        ' VIPType is read here but used only in the Info cell, after the status
                        ' cell, where it chooses between the vip and vvip icons.
                        Dim VIPType = IIf(IsDBNull(AppRows("PType")), "", StrConv(AppRows("PType").ToString(), VbStrConv.ProperCase))


                        sb.AppendLine("</td>")
                        sb.AppendLine("<td style='width:5px'></td>")
                        Dim age As String = ""

                        If Not IsDBNull(AppRows("YearAge")) AndAlso AppRows("YearAge") > 0 Then
                            age += "<span style='color:orangered;'>" & IIf(IsDBNull(AppRows("YearAge")), "", AppRows("YearAge")) & "</span>" & "Y "
                        End If
                        If Not IsDBNull(AppRows("MonthAge")) AndAlso AppRows("MonthAge") > 0 Then
                            age += "<span style='color:orangered;'>" & IIf(IsDBNull(AppRows("MonthAge")), "", AppRows("MonthAge")) & "</span>" & "M "
                        End If
                        If Not IsDBNull(AppRows("DayAge")) AndAlso AppRows("DayAge") > 0 Then
                            age += "<span style='color:orangered;'>" & IIf(IsDBNull(AppRows("DayAge")), "", AppRows("DayAge")) & "</span>" & "D"
                        End If
                        If Not IsDBNull(AppRows("IPOP")) Then
                            ' IPOP fills the Type column in upper case, so "op" shows as "OP". A
                            ' null IPOP writes an empty cell instead.
                            sb.AppendLine("<td>" & HtmlText(StrConv(IIf(IsDBNull(AppRows("IPOP")), "", AppRows("IPOP")), VbStrConv.Uppercase)) & "</td>")
                        Else
                            sb.AppendLine("<td></td>")
                        End If
                        sb.AppendLine("<td style='width:5px;'></td>")
                        If Not IsDBNull(AppRows("TPA_NAME")) Then
                            ' The TPA name is cut to 100px by the style and repeated in the title
                            ' so the full name shows on hover.
                            sb.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;' title='" & HtmlText(StrConv(IIf(IsDBNull(AppRows("TPA_NAME")), "", AppRows("TPA_NAME")), VbStrConv.ProperCase)) & "'>" & HtmlText(StrConv(IIf(IsDBNull(AppRows("TPA_NAME")), "", AppRows("TPA_NAME")), VbStrConv.ProperCase)) & "</td>")

                        Else
                            sb.AppendLine("<td></td>")
                        End If
                        sb.AppendLine("<td style='width:5px;'></td>")
                        If Not IsDBNull(AppRows("INC_DESC")) Then
                            sb.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;' title='" & HtmlText(StrConv(IIf(IsDBNull(AppRows("INC_DESC")), "", AppRows("INC_DESC")), VbStrConv.ProperCase)) & "'>" & HtmlText(StrConv(IIf(IsDBNull(AppRows("INC_DESC")), "", AppRows("INC_DESC")), VbStrConv.ProperCase)) & "</td>")
                        Else
                            sb.AppendLine("<td></td>")
                        End If
                        ' The doctor cell follows the insurance cell with no spacer between them.
                        ' This matches the header order, where Insurance and Doctor are adjacent.
                        If Not IsDBNull(AppRows("DOC_NAME")) Then
                            sb.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;' title='" & HtmlText(StrConv(IIf(IsDBNull(AppRows("DOC_NAME")), "", AppRows("DOC_NAME")), VbStrConv.ProperCase)) & "'>" & HtmlText(StrConv(IIf(IsDBNull(AppRows("DOC_NAME")), "", AppRows("DOC_NAME")), VbStrConv.ProperCase)) & "</td>")

                        Else
                            sb.AppendLine("<td></td>")
                        End If
                        sb.AppendLine("<td style='width:5px'></td>")
                        If Not IsDBNull(AppRows("INS_DATE")) Then
                            sb.AppendLine("<td>" & HtmlText(StrConv(IIf(IsDBNull(AppRows("INS_DATE")), "", AppRows("INS_DATE")), VbStrConv.ProperCase)) & "</td>")
                        End If
                        sb.AppendLine("<td style='width:5px'></td>")
                        ' Tmp is cleared before the row's data attributes are built, so nothing
                        ' from the previous row carries over.
                        Tmp = ""
                        If Not IsDBNull(AppRows("INS_PRIORITY")) Then
                            ' Only H and L are named. Any other or null priority still emits one
                            ' cell so later columns line up.
                            If IIf(IsDBNull(AppRows("INS_PRIORITY")), "", AppRows("INS_PRIORITY")) = "H" Then
                                sb.AppendLine("<td>High</td>")
                            ElseIf IIf(IsDBNull(AppRows("INS_PRIORITY")), "", AppRows("INS_PRIORITY")) = "L" Then
                                sb.AppendLine("<td>Low</td>")
                            Else
                                sb.AppendLine("<td style='width:5px'></td>")
                            End If
                        Else
                            sb.AppendLine("<td style='width:5px'></td>")
                        End If
                        ' The row's patient number, request serial, INC_CLOSE code and TPA name
                        ' are carried as data attributes on an otherwise empty PLink cell.
                        Tmp = "data-ptno='" & HtmlText(IIf(IsDBNull(AppRows("PatientNo")), "", AppRows("PatientNo"))) & "' "
                        Tmp += "data-Slno='" & HtmlText(IIf(IsDBNull(AppRows("INC_SLNO")), "", AppRows("INC_SLNO"))) & "' "
                        Tmp += "data-screen='" & HtmlText(IIf(IsDBNull(AppRows("INC_CLOSE")), "", AppRows("INC_CLOSE"))) & "' "
                        Tmp += "data-tpa='" & HtmlText(IIf(IsDBNull(AppRows("TPA_NAME")), "", AppRows("TPA_NAME"))) & "' "
                        ' The PLink cell shows nothing. Its data attributes carry the row's
                        ' identity, and data-screen holds the raw INC_CLOSE code, for example 'Q'.
                        sb.AppendLine("<td class='PLink' " & Tmp & " style='width:5px'></td>")

                        sb.AppendLine("<td>")

                        ' In this list, N reads Pending with the Completed class, S reads Sent and
                        ' Y reads Completed. A code with no branch here, such as W, still gets the
                        ' status cell, just with no label in it.
                        If IIf(IsDBNull(AppRows("INC_CLOSE")), "", AppRows("INC_CLOSE")) = "N" Then
                            sb.AppendLine("<div title='Pending' class='Completed RowLegend'>Pending</div>")
                        ElseIf IIf(IsDBNull(AppRows("INC_CLOSE")), "", AppRows("INC_CLOSE")) = "S" Then
                            sb.AppendLine("<div title='Sent' class='Consulted RowLegend'>Sent</div>")
                        ElseIf IIf(IsDBNull(AppRows("INC_CLOSE")), "", AppRows("INC_CLOSE")) = "Y" Then
                            sb.AppendLine("<div title='Completed' class='Arrived RowLegend'>Completed</div>")
                        ElseIf IIf(IsDBNull(AppRows("INC_CLOSE")), "", AppRows("INC_CLOSE")) = "R" Then
                            sb.AppendLine("<div title='Rejected' class='Pre-Consult RowLegend'>Rejected</div>")
                        ElseIf IIf(IsDBNull(AppRows("INC_CLOSE")), "", AppRows("INC_CLOSE")) = "Q" Then
                            sb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: coral !important' title='External Query Asked'>Ext. Query Asked</div>")
                        ElseIf IIf(IsDBNull(AppRows("INC_CLOSE")), "", AppRows("INC_CLOSE")) = "D" Then
                            sb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: aquamarine !important' title='External Query Replied'>Ext. Query Replied</div>")
                        ElseIf IIf(IsDBNull(AppRows("INC_CLOSE")), "", AppRows("INC_CLOSE")) = "I" Then
                            sb.AppendLine("<div class='Completed Legend1 LGShadow' style='background:  #BEF781 !important' title='Internal Query Asked'>Int. Query Asked</div>")
                        ElseIf IIf(IsDBNull(AppRows("INC_CLOSE")), "", AppRows("INC_CLOSE")) = "E" Then
                            sb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: rgba(88, 77, 252, 0.39) !important' title='Internal Query Replied'>Int. Query Replied</div>")
                        End If
                        ' IIf evaluates both arms, so Val also runs on a null count. DBNull gives
                        ' "", and Val("") is 0, so a null count shows no badge.
                        If IIf(IsDBNull(AppRows("inn_resubcount")), 0, Val(AppRows("inn_resubcount").ToString())) > 0 Then
                            ' The R badge is written into the same cell as the status label, after
                            ' it.
                            sb.AppendLine("<div  class=""Completed RowLegend"" style=""background-color: aqua;border-radius: 8px;"" title='Resubmitted'>R</div>")
                        End If
                        sb.AppendLine("</td>")

                        sb.AppendLine("<td>")
                        If VIPType = "Vi" Then
                            sb.AppendLine(" <img src='../Img/vip.png' title='' style=' '>")
                        ElseIf VIPType = "Vv" Then
                            sb.AppendLine(" <img src='../Img/vvip.png' title='' style=' '>")
                        End If
                        ' Codes N, S, Y and R add only spacing after the icon and never read
                        ' IQC_QUERYASKTO.
                        If IIf(IsDBNull(AppRows("INC_CLOSE")), "", AppRows("INC_CLOSE")) = "N" Then
                            sb.AppendLine("&nbsp;&nbsp;")
                        ElseIf IIf(IsDBNull(AppRows("INC_CLOSE")), "", AppRows("INC_CLOSE")) = "S" Then
                            sb.AppendLine("&nbsp;&nbsp;")
                        ElseIf IIf(IsDBNull(AppRows("INC_CLOSE")), "", AppRows("INC_CLOSE")) = "Y" Then
                            sb.AppendLine("&nbsp;&nbsp;")
                        ElseIf IIf(IsDBNull(AppRows("INC_CLOSE")), "", AppRows("INC_CLOSE")) = "R" Then
                            sb.AppendLine("&nbsp;&nbsp;")
                        ElseIf IIf(IsDBNull(AppRows("INC_CLOSE")), "", AppRows("INC_CLOSE")) = "Q" Then
                            ' An IQC_QUERYASKTO other than I, D or N, or a null one, adds no tag.
                            If IIf(IsDBNull(AppRows("IQC_QUERYASKTO")), "", AppRows("IQC_QUERYASKTO")) = "I" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Asked To' style='background:aliceblue;width:8px !important'>Insurance</div>")
                            ElseIf IIf(IsDBNull(AppRows("IQC_QUERYASKTO")), "", AppRows("IQC_QUERYASKTO")) = "D" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Asked To' style='background:#FFE87C;width:8px !important'>Doctor</div>")
                            ElseIf IIf(IsDBNull(AppRows("IQC_QUERYASKTO")), "", AppRows("IQC_QUERYASKTO")) = "N" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Asked To' style='background:cornsilk;width:8px !important'>Nurse</div>")
                            End If
                        ElseIf IIf(IsDBNull(AppRows("INC_CLOSE")), "", AppRows("INC_CLOSE")) = "D" Then
                            If IIf(IsDBNull(AppRows("IQC_QUERYASKTO")), "", AppRows("IQC_QUERYASKTO")) = "I" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Asked To' style='background:aliceblue;width:8px !important'>Insurance</div>")
                            ElseIf IIf(IsDBNull(AppRows("IQC_QUERYASKTO")), "", AppRows("IQC_QUERYASKTO")) = "D" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Asked To' style='background:#FFE87C;width:8px !important'>Doctor</div>")
                            ElseIf IIf(IsDBNull(AppRows("IQC_QUERYASKTO")), "", AppRows("IQC_QUERYASKTO")) = "N" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Asked To' style='background:cornsilk;width:8px !important'>Nurse</div>")
                            End If
                        ElseIf IIf(IsDBNull(AppRows("INC_CLOSE")), "", AppRows("INC_CLOSE")) = "I" Then
                            If IIf(IsDBNull(AppRows("IQC_QUERYASKTO")), "", AppRows("IQC_QUERYASKTO")) = "I" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Asked To' style='background:aliceblue;width:8px !important'>Insurance</div>")
                            ElseIf IIf(IsDBNull(AppRows("IQC_QUERYASKTO")), "", AppRows("IQC_QUERYASKTO")) = "D" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Asked To' style='background:#FFE87C;width:8px !important'>Doctor</div>")
                            ElseIf IIf(IsDBNull(AppRows("IQC_QUERYASKTO")), "", AppRows("IQC_QUERYASKTO")) = "N" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Asked To' style='background:cornsilk;width:8px !important'>Nurse</div>")
                            End If
                        ElseIf IIf(IsDBNull(AppRows("INC_CLOSE")), "", AppRows("INC_CLOSE")) = "E" Then
                            If IIf(IsDBNull(AppRows("IQC_QUERYASKTO")), "", AppRows("IQC_QUERYASKTO")) = "I" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Asked To' style='background:aliceblue;width:8px !important'>Insurance</div>")
                            ElseIf IIf(IsDBNull(AppRows("IQC_QUERYASKTO")), "", AppRows("IQC_QUERYASKTO")) = "D" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Asked To' style='background:#FFE87C;width:8px !important'>Doctor</div>")
                            ElseIf IIf(IsDBNull(AppRows("IQC_QUERYASKTO")), "", AppRows("IQC_QUERYASKTO")) = "N" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Asked To' style='background:cornsilk;width:8px !important'>Nurse</div>")
                            End If
                        End If
                        sb.AppendLine("</td>")

                        ' The record link carries urlmenu plus a patient-ID search. Example:
                        ' urlmenu U and patient P1 give "U&Access=S&SearchBy=patient
                        ' id&SearchValue=P1", HTML-encoded for the attribute.
                        sb.AppendLine("<td style='width:5px'><img title='View Patient Record' src='../img/view.png' style='width:20px;' id='img_PatientRecord' data-url='" & HtmlText(urlmenu & "&Access=S&SearchBy=patient id&SearchValue=" & AppRows("PatientNo")) & "'/></td>")
                        ' The claim-form icon appears when sfilepath is not null, and the
                        ' approved-files icon when apprfilepath is not null. Both can show in the
                        ' same cell.
                        sb.AppendLine("<td style='width:5px'>" & IIf(IsDBNull(AppRows("sfilepath")), "", "<img title='Claim Form Attached' src='../img/Attach.png' style='width:16px;' id='img_PatientAttachement' />") & "" & IIf(IsDBNull(AppRows("apprfilepath")), "", "  <img title='Approved Files' src='../img/attach_grey.png' style='width:16px;' id='img_PatientAttachement' />") & "</td>")
                        ' Tmp is cleared again once the row is written.
                        Tmp = ""
                        sb.AppendLine("</tr>")
                    Next
                    If ApRow = 0 Then
                        sb.AppendLine("<tr>")
                        ' The colspan of 20 equals the number of header cells in this table. Keep
                        ' the two in step if columns change.
                        sb.AppendLine("<td colspan='20' style='text-align:center'>No Pending Procedure Requests !</td>")
                        sb.AppendLine("</tr>")
                    End If

                    ' The table and its container are closed inside this FilterBy block. A hidden
                    ' list leaves no markup behind.
                    sb.AppendLine("        </tbody></table>")
                    sb.AppendLine("    </div>")
                End If
                ' This is fetched even when FilterBy hides the sent table, because the S, Q, D, W
                ' and Y summary counts below read from dtpSentPrereq.
                dtpSentPrereq = InsuranceBLLobj.GetProcedureRequests(FromdateUn, ToDateUn, Status, "All", TPA, Insurance, Doctor, ptno, "S")
                ' The sent table appears for FilterBy SP, QP, DP, YP, WP or ALL. A value in
                ' neither list, such as TP, shows only the summary panel.
                If FilterBy = "SP" Or FilterBy = "ALL" Or FilterBy = "QP" Or FilterBy = "DP" Or FilterBy = "YP" Or FilterBy = "WP" Then

                    ' This table's header matches the pending one except for the extra Sent Date
                    ' column after Req. Date. Its ids are DivOutPatListCompleted and
                    ' tblFBCompleted.
                    sb.AppendLine("   <h1>Sent Procedure Request List <img id='btnMaxMinOpCompletedList' src='../img/Maximize16.png' class='NewButton' style='width:10px;height:10px;float:right;  margin-top: 7px;margin-right: 3px;' title='Maximize'></h1>")
                    sb.AppendLine("   	<div id='DivOutPatListCompleted'  name='SP' " & IIf(FilterBy = "ALL", "", "style='height:92%; !important'") & " >")
                    sb.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblFBCompleted'>")
                    sb.AppendLine("    <thead>")
                    sb.AppendLine("      <tr>")
                    sb.AppendLine("        <th align='center'>Sl#</th>")
                    sb.AppendLine("        <th>Policy/Card No</th>")
                    sb.AppendLine("        <th>Patient ID</th>")
                    sb.AppendLine("        <th>Patient Name</th>")
                    sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    sb.AppendLine("        <th>Type</th>")
                    sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    sb.AppendLine("        <th>TPA</th>")
                    sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    sb.AppendLine("        <th>Insurance</th>")
                    sb.AppendLine("        <th>Doctor </th>")
                    sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    sb.AppendLine("        <th>Req. Date </th>")
                    sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    sb.AppendLine("        <th>Sent Date</th>")
                    sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    sb.AppendLine("        <th>Priority</th>")
                    sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    sb.AppendLine("        <th>Status</th>")
                    sb.AppendLine("        <th>Info</th>")
                    sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    sb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                    sb.AppendLine("      </tr>")
                    sb.AppendLine("     </thead>")
                    sb.AppendLine("     <tbody >")
                    ' This ApRow is a new variable scoped to the sent block, so the sent list's
                    ' numbering restarts at 1.
                    Dim ApRow As Integer = 0
                    ' The same first-letter filter as the pending list is applied, this time to
                    ' dtpSentPrereq. Example: FilterBy "QP" keeps rows whose INC_CLOSE is 'Q', and
                    ' "WP" keeps rows with 'W'.
                    For Each AppRows As DataRow In IIf(FilterBy = "ALL", dtpSentPrereq.Rows, dtpSentPrereq.Select("INC_CLOSE='" & FilterBy.Substring(0, 1) & "'"))
                        ApRow = ApRow + 1
                        sb.AppendLine("<tr>")
                        sb.AppendLine("<td>" & ApRow & "</td>")
                        If Not IsDBNull(AppRows("INS_POLICYNO")) Then
                            sb.AppendLine("<td>" & HtmlText(AppRows("INS_POLICYNO")) & "</td>")
                        Else
                            sb.AppendLine("<td></td>")
                        End If
                        sb.AppendLine("<td>" & HtmlText(IIf(IsDBNull(AppRows("PatientNo")), "", AppRows("PatientNo"))) & "</td>")
                        sb.AppendLine("<td style='font-weight:bold;vertical-align:middle;text-overflow: ellipsis;max-width: 100px;' class='PInfoTd' valign='middle'>")
                        If IsDBNull(AppRows("PATIENTPHOTO")) Then
                            sb.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                        Else
                            sb.AppendLine("<img src='" & HtmlText(HospSetObj.WebImagePath & "/PatientPhoto/" & IIf(IsDBNull(AppRows("PATIENTPHOTO")), "", AppRows("PATIENTPHOTO"))) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                        End If

                        sb.AppendLine(HtmlText(AppRows("SalDesc").ToString().Replace(".", "") & ". " & IIf(IsDBNull(AppRows("PatientName")), "", AppRows("PatientName"))))
                        ' VIPType is used later, in the Info cell after the status cell.
                        Dim VIPType = IIf(IsDBNull(AppRows("PType")), "", StrConv(AppRows("PType").ToString(), VbStrConv.ProperCase))

                        sb.AppendLine("</td>")
                        sb.AppendLine("<td style='width:5px'></td>")

                        Dim age As String = ""

                        If Not IsDBNull(AppRows("YearAge")) AndAlso AppRows("YearAge") > 0 Then
                            age += "<span style='color:orangered;'>" & AppRows("YearAge") & "</span>" & "Y "
                        End If
                        If Not IsDBNull(AppRows("MonthAge")) AndAlso AppRows("MonthAge") > 0 Then
                            age += "<span style='color:orangered;'>" & AppRows("MonthAge") & "</span>" & "M "
                        End If
                        If Not IsDBNull(AppRows("DayAge")) AndAlso AppRows("DayAge") > 0 Then
                            age += "<span style='color:orangered;'>" & AppRows("DayAge") & "</span>" & "D"
                        End If

                        If Not IsDBNull(AppRows("IPOP")) Then
                            ' StrConv receives the raw column here. The IsDBNull check just above
                            ' guarantees it is not null.
                            sb.AppendLine("<td>" & HtmlText(StrConv(AppRows("IPOP"), VbStrConv.Uppercase)) & "</td>")
                        Else
                            sb.AppendLine("<td></td>")
                        End If
                        sb.AppendLine("<td style='width:5px' ></td>")
                        If Not IsDBNull(AppRows("TPA_NAME")) Then
                            sb.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;' title='" & HtmlText(StrConv(AppRows("TPA_NAME"), VbStrConv.ProperCase)) & "'>" & HtmlText(StrConv(AppRows("TPA_NAME"), VbStrConv.ProperCase)) & "</td>")
                        Else
                            sb.AppendLine("<td></td>")
                        End If
                        sb.AppendLine("<td style='width:5px'></td>")
                        If Not IsDBNull(AppRows("INC_DESC")) Then
                            sb.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;' title='" & HtmlText(StrConv(AppRows("INC_DESC"), VbStrConv.ProperCase)) & "'>" & HtmlText(StrConv(AppRows("INC_DESC"), VbStrConv.ProperCase)) & "</td>")
                        Else
                            sb.AppendLine("<td></td>")
                        End If
                        If Not IsDBNull(AppRows("DOC_NAME")) Then
                            sb.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;' title='" & HtmlText(StrConv(AppRows("DOC_NAME"), VbStrConv.ProperCase)) & "'>" & HtmlText(StrConv(AppRows("DOC_NAME"), VbStrConv.ProperCase)) & "</td>")
                        Else
                            sb.AppendLine("<td></td>")
                        End If
                        sb.AppendLine("<td style='width:5px'></td>")
                        If Not IsDBNull(AppRows("INS_DATE")) Then
                            sb.AppendLine("<td>" & HtmlText(StrConv(AppRows("INS_DATE"), VbStrConv.ProperCase)) & "</td>")
                        End If
                        sb.AppendLine("<td style='width:5px'></td>")
                        ' The Sent Date column shows INS_SENDDATE as text. A null send date still
                        ' writes a narrow empty cell, so the column keeps its place.
                        If Not IsDBNull(AppRows("INS_SENDDATE")) Then
                            sb.AppendLine("<td>" & HtmlText(StrConv(AppRows("INS_SENDDATE"), VbStrConv.ProperCase)) & "</td>")
                        Else
                            sb.AppendLine("<td style='width:5px'></td>")
                        End If
                        sb.AppendLine("<td style='width:5px'></td>")
                        Tmp = ""
                        ' The priority mapping matches the pending list: H shows High, L shows
                        ' Low, and anything else, including null, gives an empty cell.
                        If Not IsDBNull(AppRows("INS_PRIORITY")) Then
                            If AppRows("INS_PRIORITY") = "H" Then
                                sb.AppendLine("<td>High</td>")
                            ElseIf AppRows("INS_PRIORITY") = "L" Then
                                sb.AppendLine("<td>Low</td>")
                            Else
                                sb.AppendLine("<td style='width:5px'></td>")
                            End If
                        Else
                            sb.AppendLine("<td style='width:5px'></td>")
                        End If
                        ' Here the columns go to HtmlText directly, without the null-to-"" mapping
                        ' that the pending list applies.
                        Tmp = "data-ptno='" & HtmlText(AppRows("PatientNo")) & "' "
                        Tmp += "data-Slno='" & HtmlText(AppRows("INC_SLNO")) & "' "
                        Tmp += "data-screen='" & HtmlText(AppRows("INC_CLOSE")) & "' "
                        Tmp += "data-tpa='" & HtmlText(AppRows("TPA_NAME")) & "' "
                        ' The PLink cell carries the same four attribute names as in the pending
                        ' list.
                        sb.AppendLine("<td class='PLink' " & Tmp & "style='width:5px'></td>")
                        ' These counts are filled only for codes S and Y, from the row's APPROVED,
                        ' REJECTED, PENDING, NOTREQUIRED and TOTAL columns. Any of the first four
                        ' that is null stays 0.
                        Dim approvedCount As Integer = 0
                        Dim rejectedCount As Integer = 0
                        Dim pendingCount As Integer = 0
                        Dim notRequiredCount As Integer = 0
                        Dim procedureCount As Integer = 0

                        ' The Insprereq table tallies INS_MARK through a detail query per request.
                        ' This list instead labels S and Y rows from count columns already in the
                        ' fetched row, so no extra query runs per row.
                        If AppRows("INC_CLOSE") = "N" Then
                            sb.AppendLine("<td><div title='Pending' class='Completed RowLegend'>Pending</div></td>")
                        ElseIf AppRows("INC_CLOSE") = "S" Or AppRows("INC_CLOSE") = "Y" Then
                            If Not IsDBNull(AppRows("APPROVED")) Then
                                approvedCount = CInt(AppRows("APPROVED"))
                            End If
                            If Not IsDBNull(AppRows("REJECTED")) Then
                                rejectedCount = CInt(AppRows("REJECTED"))
                            End If
                            If Not IsDBNull(AppRows("PENDING")) Then
                                pendingCount = CInt(AppRows("PENDING"))
                            End If
                            If Not IsDBNull(AppRows("NOTREQUIRED")) Then
                                notRequiredCount = CInt(AppRows("NOTREQUIRED"))
                            End If
                            procedureCount = CInt(AppRows("TOTAL"))
                            ' Example: TOTAL 5, APPROVED 2, PENDING 2, REJECTED 1 gives 2+2+1 = 5, which shows
                            ' "Partialy Approved". Example: TOTAL 4, APPROVED 1, REJECTED 2,
                            ' NOTREQUIRED 1, PENDING 0 gives 3 = 4-1, which shows "Completed(R)".
                            ' TOTAL 0 with no APPROVED count also equals zero and shows
                            ' Completed(F).
                            If approvedCount = procedureCount Then
                                sb.AppendLine("<td><div title='Fully Approved' class='Arrived RowLegend'>Completed(F)</div></td>")
                            ElseIf pendingCount > 0 And (approvedCount + rejectedCount) > 0 Then
                                If approvedCount + pendingCount + rejectedCount = procedureCount Then
                                    sb.AppendLine("<td><div class='Pre-Consult_pro RowLegend'  title='Partialy Approved/Pending/Rejected' id='divLegendpart_appr' style='background: #97d0d0 !important'>Partialy Approved</div></td>")
                                ElseIf pendingCount + rejectedCount = procedureCount Then
                                    sb.AppendLine("<td><div class='Pre-Consult_pro RowLegend'  title='Partialy Pending/Rejected' id='divLegendpart_rej' style='background: #c3f8f8 !important'>Partialy Rejected</div></td>")
                                End If
                            ElseIf pendingCount = 0 Then
                                If (approvedCount + rejectedCount + pendingCount) = (procedureCount - notRequiredCount) Then
                                    sb.AppendLine("<td><div class='Pre-Consult_pro RowLegend' title='Partially Approved & PartiallyRejected or fully Rejected' id='divLegendpart_appr_part_rej' style='background: #90b3c7 !important'>Completed(R)</div></td>")
                                End If
                            Else
                                ' Sent is reached when some lines are pending and none are
                                ' approved or rejected. Example: TOTAL 3 with PENDING 3 shows
                                ' Sent.
                                sb.AppendLine("<td><div title='Sent' class='Consulted RowLegend'>Sent</div></td>")
                            End If
                        ElseIf AppRows("INC_CLOSE") = "R" Then
                            sb.AppendLine("<td><div title='Rejected' class='Pre-Consult RowLegend'>Rejected</div></td>")
                        ElseIf AppRows("INC_CLOSE") = "Q" Then
                            sb.AppendLine("<td><div class='Completed RowLegend' style='background: coral !important' title='External Query Asked'>Ext. Query Asked</div></td>")
                        ElseIf AppRows("INC_CLOSE") = "D" Then
                            sb.AppendLine("<td><div class='Completed RowLegend' style='background: aquamarine !important' title='External Query Replied'>Ext. Query Replied</div></td>")
                        ElseIf AppRows("INC_CLOSE") = "I" Then
                            sb.AppendLine("<td><div class='Completed RowLegend' style='background: #BEF781 !important' title='Internal Query Asked'>Int. Query Asked</div></td>")
                        ElseIf AppRows("INC_CLOSE") = "E" Then
                            sb.AppendLine("<td><div class='Completed RowLegend'style='background: rgba(88, 77, 252, 0.39) !important' title='Internal Query Replied'>Int. Query Replied</div></td>")
                        ElseIf AppRows("INC_CLOSE") = "W" Then
                            sb.AppendLine("<td><div class='Completed RowLegend' style='background: #CCC !important' title='External Query Submitted'>Ext. Query Submitted</div></td>")
                        End If
                        sb.AppendLine("<td>")
                        If VIPType = "Vi" Then
                            sb.AppendLine(" <img src='../Img/vip.png' title='' style=' '>")
                        ElseIf VIPType = "Vv" Then
                            sb.AppendLine(" <img src='../Img/vvip.png' title='' style='  '>")
                        End If
                        If IIf(IsDBNull(AppRows("INC_CLOSE")), "", AppRows("INC_CLOSE")) = "N" Then
                            sb.AppendLine("&nbsp;&nbsp;")
                        ElseIf IIf(IsDBNull(AppRows("INC_CLOSE")), "", AppRows("INC_CLOSE")) = "S" Then
                            sb.AppendLine("&nbsp;&nbsp;")
                        ElseIf IIf(IsDBNull(AppRows("INC_CLOSE")), "", AppRows("INC_CLOSE")) = "Y" Then
                            sb.AppendLine("&nbsp;&nbsp;")
                        ElseIf IIf(IsDBNull(AppRows("INC_CLOSE")), "", AppRows("INC_CLOSE")) = "R" Then
                            sb.AppendLine("&nbsp;&nbsp;")
                        ElseIf IIf(IsDBNull(AppRows("INC_CLOSE")), "", AppRows("INC_CLOSE")) = "Q" Then
                            If IIf(IsDBNull(AppRows("IQC_QUERYASKTO")), "", AppRows("IQC_QUERYASKTO")) = "I" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Asked To' style='background:aliceblue;width:8px !important'>Insurance</div>")
                            ElseIf IIf(IsDBNull(AppRows("IQC_QUERYASKTO")), "", AppRows("IQC_QUERYASKTO")) = "D" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Asked To' style='background:#FFE87C;width:8px !important'>Doctor</div>")
                            ElseIf IIf(IsDBNull(AppRows("IQC_QUERYASKTO")), "", AppRows("IQC_QUERYASKTO")) = "N" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Asked To' style='background:cornsilk;width:8px !important'>Nurse</div>")
                            End If
                        ElseIf IIf(IsDBNull(AppRows("INC_CLOSE")), "", AppRows("INC_CLOSE")) = "D" Then
                            If IIf(IsDBNull(AppRows("IQC_QUERYASKTO")), "", AppRows("IQC_QUERYASKTO")) = "I" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Asked To' style='background:aliceblue;width:8px !important'>Insurance</div>")
                            ElseIf IIf(IsDBNull(AppRows("IQC_QUERYASKTO")), "", AppRows("IQC_QUERYASKTO")) = "D" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Asked To' style='background:#FFE87C;width:8px !important'>Doctor</div>")
                            ElseIf IIf(IsDBNull(AppRows("IQC_QUERYASKTO")), "", AppRows("IQC_QUERYASKTO")) = "N" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Asked To' style='background:cornsilk;width:8px !important'>Nurse</div>")
                            End If
                        ElseIf IIf(IsDBNull(AppRows("INC_CLOSE")), "", AppRows("INC_CLOSE")) = "I" Then
                            If IIf(IsDBNull(AppRows("IQC_QUERYASKTO")), "", AppRows("IQC_QUERYASKTO")) = "I" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Asked To' style='background:aliceblue;width:8px !important'>Insurance</div>")
                            ElseIf IIf(IsDBNull(AppRows("IQC_QUERYASKTO")), "", AppRows("IQC_QUERYASKTO")) = "D" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Asked To' style='background:#FFE87C;width:8px !important'>Doctor</div>")
                            ElseIf IIf(IsDBNull(AppRows("IQC_QUERYASKTO")), "", AppRows("IQC_QUERYASKTO")) = "N" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Asked To' style='background:cornsilk;width:8px !important'>Nurse</div>")
                            End If
                        ElseIf IIf(IsDBNull(AppRows("INC_CLOSE")), "", AppRows("INC_CLOSE")) = "E" Then
                            If IIf(IsDBNull(AppRows("IQC_QUERYASKTO")), "", AppRows("IQC_QUERYASKTO")) = "I" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Asked To' style='background:aliceblue;width:8px !important'>Insurance</div>")
                            ElseIf IIf(IsDBNull(AppRows("IQC_QUERYASKTO")), "", AppRows("IQC_QUERYASKTO")) = "D" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Asked To' style='background:#FFE87C;width:8px !important'>Doctor</div>")
                            ElseIf IIf(IsDBNull(AppRows("IQC_QUERYASKTO")), "", AppRows("IQC_QUERYASKTO")) = "N" Then
                                sb.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Asked To' style='background:cornsilk;width:8px !important'>Nurse</div>")
                            End If
                        End If
                        sb.AppendLine("</td>")
                        ' The record link has the id img_SentPatientRecord, where the pending list
                        ' uses img_PatientRecord. The URL is built the same way from urlmenu and
                        ' the patient number.
                        sb.AppendLine("<td style='width:5px'><img title='View Patient Record' src='../img/view.png' style='width:20px;' id='img_SentPatientRecord' data-url='" & HtmlText(urlmenu & "&Access=S&SearchBy=patient id&SearchValue=" & AppRows("PatientNo")) & "'/></td>")
                        ' The claim-form icon here has the id img_SentPatientAttach. The
                        ' approved-files icon keeps the id img_PatientAttachement in both lists.
                        sb.AppendLine("<td style='width:5px'>" & IIf(IsDBNull(AppRows("sfilepath")), "", "<img title='Claim Form Attached' src='../img/Attach.png' style='width:16px;' id='img_SentPatientAttach' />") & "" & IIf(IsDBNull(AppRows("apprfilepath")), "", "  <img title='Approved Files' src='../img/attach_grey.png' style='width:16px;' id='img_PatientAttachement' />") & "</td>")
                        sb.AppendLine("</tr>")
                    Next
                    If ApRow = 0 Then
                        sb.AppendLine("<tr>")
                        ' The colspan of 22 equals the number of header cells in the sent table,
                        ' which has the extra Sent Date column.
                        sb.AppendLine("<td colspan='22' style='text-align:center'>No  Procedure Requests !</td>")
                        sb.AppendLine("</tr>")
                    End If

                    sb.AppendLine("        </tbody></table>")
                    sb.AppendLine("    </div>")
                End If
                ' This closes DivDashBoardOP. The summary panel that follows is its sibling in the
                ' output, not a child.
                sb.AppendLine(" </div>")
                ' TotalCount accumulates each category as its block is written. DoctorCount is
                ' reused for whichever category is being emitted, so the Total block must stay
                ' last.
                Dim TotalCount As Integer = 0
                Dim DoctorCount As Integer = 0

                sb.AppendLine("         <div id='DivRightSummary' class='LGShadow' >                  ")
                sb.AppendLine("         <div id='DivSummaryCap'><img id='imgSummExpand' src='../img/Hide.png' alt='' style='top: 200px;position: absolute;left: -3px;'/></div>                  ")
                sb.AppendLine(" 	<h1 style='margin-top: 0px;'>Summary Information</h1>             ")
                ' SummaryValues has a fixed height of 425px and scrolls when its nine count blocks
                ' overflow.
                sb.AppendLine("      <!-- Summary Values and Notes -->  <div id='SummaryValues' style='height: 425px;overflow: auto;' >                            ")

                ' The summary counts come from the whole fetched tables, not from the FilterBy row
                ' filter. They keep showing all codes while only one list is displayed. Each
                ' page_code matches one of the FilterBy codes tested above.
                DoctorCount = dtAppointments.Select("[INC_CLOSE]='N'").Count()
                TotalCount = TotalCount + DoctorCount
                sb.AppendLine("     <div class='SummaryMain'>                                        ")
                ' The pointer cursor is added only when the count is above zero, so empty
                ' categories do not look clickable.
                sb.AppendLine("     	<div class='SummaryCount' page_code='NP' " & IIf(DoctorCount > 0, " style='cursor:pointer;'", "") & " >" & DoctorCount & "</div>")
                sb.AppendLine("         <div class='SummaryNote' page_code='NP' " & IIf(DoctorCount > 0, " style='cursor:pointer;'", "") & ">Pending Procedure Requests</div>          ")
                sb.AppendLine("     </div>")

                DoctorCount = dtpSentPrereq.Select("[INC_CLOSE]='S'").Count()
                TotalCount = TotalCount + DoctorCount
                sb.AppendLine("     <div class='SummaryMain'>                                        ")
                sb.AppendLine("     	<div class='SummaryCount' page_code='SP' " & IIf(DoctorCount > 0, " style='cursor:pointer;'", "") & ">" & DoctorCount & "</div>")
                sb.AppendLine("         <div class='SummaryNote' page_code='SP' " & IIf(DoctorCount > 0, " style='cursor:pointer;'", "") & ">Sent Procedure Requests</div>          ")
                sb.AppendLine("     </div>")

                DoctorCount = dtpSentPrereq.Select("[INC_CLOSE]='Q'").Count()
                TotalCount = TotalCount + DoctorCount
                sb.AppendLine("     <div class='SummaryMain'>                                        ")
                sb.AppendLine("     	<div class='SummaryCount' page_code='QP' " & IIf(DoctorCount > 0, " style='cursor:pointer;'", "") & ">" & DoctorCount & "</div>")
                sb.AppendLine("         <div class='SummaryNote' page_code='QP' " & IIf(DoctorCount > 0, " style='cursor:pointer;'", "") & ">Ext. Query Asked</div>          ")
                sb.AppendLine("     </div>")

                DoctorCount = dtpSentPrereq.Select("[INC_CLOSE]='D'").Count()
                TotalCount = TotalCount + DoctorCount
                sb.AppendLine("     <div class='SummaryMain'>                                        ")
                sb.AppendLine("     	<div class='SummaryCount' page_code='DP' " & IIf(DoctorCount > 0, " style='cursor:pointer;'", "") & ">" & DoctorCount & "</div>")
                sb.AppendLine("         <div class='SummaryNote' page_code='DP' " & IIf(DoctorCount > 0, " style='cursor:pointer;'", "") & ">Ext. Query Replied</div>          ")
                sb.AppendLine("     </div>")

                DoctorCount = dtpSentPrereq.Select("[INC_CLOSE]='W'").Count()
                TotalCount = TotalCount + DoctorCount
                sb.AppendLine("     <div class='SummaryMain'>                                        ")
                sb.AppendLine("     	<div class='SummaryCount' page_code='WP' " & IIf(DoctorCount > 0, " style='cursor:pointer;'", "") & ">" & DoctorCount & "</div>")
                sb.AppendLine("         <div class='SummaryNote' page_code='WP' " & IIf(DoctorCount > 0, " style='cursor:pointer;'", "") & ">Ext. Query Submitted</div>          ")
                sb.AppendLine("     </div>")

                ' Internal query counts come from the pending table. This matches the pending
                ' list, which accepts FilterBy IP and EP.
                DoctorCount = dtAppointments.Select("[INC_CLOSE]='I'").Count()
                TotalCount = TotalCount + DoctorCount
                sb.AppendLine("     <div class='SummaryMain'>                                        ")
                sb.AppendLine("     	<div class='SummaryCount' page_code='IP' " & IIf(DoctorCount > 0, " style='cursor:pointer;'", "") & ">" & DoctorCount & "</div>")
                sb.AppendLine("         <div class='SummaryNote' page_code='IP' " & IIf(DoctorCount > 0, " style='cursor:pointer;'", "") & ">Int. Query Asked</div>          ")
                sb.AppendLine("     </div>")

                DoctorCount = dtAppointments.Select("[INC_CLOSE]='E'").Count()
                TotalCount = TotalCount + DoctorCount
                sb.AppendLine("     <div class='SummaryMain'>                                        ")
                sb.AppendLine("     	<div class='SummaryCount' page_code='EP' " & IIf(DoctorCount > 0, " style='cursor:pointer;'", "") & ">" & DoctorCount & "</div>")
                sb.AppendLine("         <div class='SummaryNote' page_code='EP' " & IIf(DoctorCount > 0, " style='cursor:pointer;'", "") & ">Int. Query Replied</div>          ")
                sb.AppendLine("     </div>")

                ' The Y count is labelled Completed Request, and its block is closed after the
                ' blank line that follows.
                DoctorCount = dtpSentPrereq.Select("[INC_CLOSE]='Y'").Count()
                TotalCount = TotalCount + DoctorCount
                sb.AppendLine("     <div class='SummaryMain'>                                        ")
                sb.AppendLine("     	<div class='SummaryCount' page_code='YP' " & IIf(DoctorCount > 0, " style='cursor:pointer;'", "") & ">" & DoctorCount & "</div>")
                sb.AppendLine("         <div class='SummaryNote' page_code='YP' " & IIf(DoctorCount > 0, " style='cursor:pointer;'", "") & ">Completed Request</div>          ")

                sb.AppendLine("     </div>")

                ' The total is the sum of the eight counts above. Example: N 3, S 2, Q 1 and all
                ' others 0 gives 6. Rows with any other INC_CLOSE code, such as R, are not in any
                ' count.
                DoctorCount = TotalCount
                ' The Total block carries page_code TP, which neither list's FilterBy test
                ' accepts.
                sb.AppendLine("     <div class='SummaryMain'>                                        ")
                sb.AppendLine("     	<div class='SummaryCount' page_code='TP' " & IIf(DoctorCount > 0, " style='cursor:pointer;'", "") & ">" & DoctorCount & "</div>")
                sb.AppendLine("         <div class='SummaryNote' page_code='TP' " & IIf(DoctorCount > 0, " style='cursor:pointer;'", "") & "><b class='DocName'>Total Requests</b></div>  ")
                sb.AppendLine("     </div>")
                ' These two closing tags end SummaryValues and then DivRightSummary.
                sb.AppendLine(" </div> ")
                sb.AppendLine(" </div> ")
            End If
            ' All markup is buffered and written once. An exception anywhere above leaves the
            ' response empty instead of sending a partial table.
            Response.Write(sb.ToString())
        Catch ex As Exception
            ' The exception is logged with the method name, message and raw URL, and is not
            ' rethrown. The caller receives an empty body rather than an error.
            genFn.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod().Name & " , " & "Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub

End Class
