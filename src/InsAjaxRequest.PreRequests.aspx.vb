#Region "Imports"

Imports Cylaza.Mediware.CAS.Core
Imports Cylaza.Mediware.CAS.Domain
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.Web.Services
Imports System.Web.Script.Services
Imports System.IO
Imports System.Reflection
Imports System.Text

#End Region

Partial Public Class InsAjaxRequest
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Writes one HTML fragment straight to the response: a pending table, a processed table and a
    ''' summary panel. FromDate and ToDate are "dd/MM/yyyy" strings. Status goes to the data layer.
    ''' FilterBy is "ALL" or a four-letter page code whose first letter is a PreReqStatus value,
    ''' such as "APRE" for 'A'. Any exception is logged and nothing is written, so the caller gets
    ''' an empty response rather than partial markup.
    ''' </summary>
    Private Sub INS_PreRequest(ByVal FromDate As String, Optional ByVal ToDate As String = "", Optional ByVal Status As String = "All", Optional ByVal FilterBy As String = "ALL")
        ' GenFunction is created outside the Try so the Catch block can still reach it for
        ' logging. Inside the Try it also parses the two date strings.
        Dim _GenFun As New GenFunction
        ' Assigned twice: first an empty instance, then the settings returned by
        ' GetHospitalSettings. Only WebImagePath is read from it, when a photo URL is built.
        Dim _objHospset As HospitalSettingsDto
        ' Its only use is the single GetHospitalSettings call at the top of the Try.
        Dim _objSettingBll As SettingsBLL
        ' One InsuranceBLL instance serves every data call here: the amount format, the period
        ' range and both request lists.
        Dim _inscBLL As New InsuranceBLL
        ' dtViewOption receives the list fetched with Status unchanged. It feeds the second table
        ' and the S, A, R, Q, D and W summary counts.
        Dim dtViewOption As New DataTable
        ' The whole fragment (both tables and the summary panel) is built in this one builder and
        ' written in a single call at the end.
        Dim _sbAppointment As New StringBuilder
        ' These two dates are resolved once and passed unchanged to both
        ' GetInsurancePreRequestList calls, so both lists cover the same period.
        Dim _dtFDate, _dtTDate As DateTime
        ' PatLink is reused for every row of both tables. It is cleared and rebuilt per row, so no
        ' attributes carry over from the previous row.
        Dim PatLink As String = ""
        ' Shared by both loops as the 1-based serial shown in the Sl# column. It is reset to 0
        ' before each table so the second table restarts at 1.
        Dim i As Integer = 0

        ' A new SettingsBLL is created here, and its GetHospitalSettings call is the first step
        ' inside the Try.
        _objSettingBll = New SettingsBLL
        ' This placeholder only gives the variable a value. It is overwritten by
        ' GetHospitalSettings before any field is read.
        _objHospset = New HospitalSettingsDto

        ' FormatDecimal is the Format pattern used for every amount cell in both tables.
        Dim FormatDecimal As String = _inscBLL.FormatDecimal()

        ' Declarations above stay outside the Try so that _GenFun exists when the Catch needs to
        ' write the log entry.
        Try
            ' Settings are read first because photo URLs are built from WebImagePath.
            _objHospset = _objSettingBll.GetHospitalSettings
            Dim dtPreReq As New DataTable

            ' An empty FromDate means no start was chosen, so the start date comes from the
            ' configured period range relative to today.
            If FromDate = "" Then
                ' Date.Today has a zero time part, so the start is midnight and the later AddDays
                ' keeps that midnight time.
                _dtFDate = Date.Today
                ' dtpastday is consulted only for row 0 and its INC_PERIODRANGE column. Any
                ' further rows are ignored.
                Dim dtpastday As DataTable
                ' GetInsurancePeriodRange is called only on this branch. An explicit FromDate
                ' never reads the configured range.
                dtpastday = _inscBLL.GetInsurancePeriodRange()
                ' Only an existing, non-null INC_PERIODRANGE moves the start back. With no row or
                ' a null value the range starts today.
                If (dtpastday.Rows.Count > 0 Or Not dtpastday.Rows.Count = 0) AndAlso Not IsDBNull(dtpastday.Rows(0).Item("INC_PERIODRANGE")) Then

                    ' The stored value is converted to String and then to Double below. For
                    ' example, a stored 30 becomes "30", then 30.0, and the start moves to thirty
                    ' days before today.
                    Dim periodRangeDays As String = IIf(IsDBNull(dtpastday.Rows(0).Item("INC_PERIODRANGE")), "", dtpastday.Rows(0).Item("INC_PERIODRANGE"))
                    ' The value is a day count: 7 gives today minus 7 days. A non-numeric value
                    ' makes CDbl throw, and the whole call ends in the Catch.
                    _dtFDate = _dtFDate.AddDays(-CDbl(periodRangeDays))
                End If
            Else
                ' An unparseable FromDate falls back to today rather than failing.
                If _GenFun.ConvertToDate(FromDate, _dtFDate, "dd/MM/yyyy") = False Then
                    ' DateTime.Today is used here as well, so an unparseable FromDate gives the
                    ' same midnight start as an empty FromDate with no period range row.
                    _dtFDate = DateTime.Today
                End If
            End If

            ' ToDate is resolved after FromDate because its fallback, for an unparseable value, is
            ' the already-resolved start date.
            If ToDate = "" Then
                ' With both dates empty and a period of 30, the list runs from thirty days before
                ' today up to today.
                _dtTDate = DateTime.Today
            Else
                ' An unparseable ToDate falls back to the start date, giving a one-day range. An
                ' empty ToDate means today.
                If _GenFun.ConvertToDate(ToDate, _dtTDate, "dd/MM/yyyy") = False Then
                    ' This copies the resolved start, so if FromDate also failed to parse, both
                    ' ends become today.
                    _dtTDate = _dtFDate
                End If
            End If


            ' The pending list is fetched with Status prefixed by "P", so the default "All" is
            ' sent as "PAll". The processed list below passes Status unchanged. Both use the same
            ' resolved date range.
            dtPreReq = _inscBLL.GetInsurancePreRequestList(_dtFDate, _dtTDate, "P" & Status, "")

            ''Starting Of Pending Pre-Request Lists
            _sbAppointment.AppendLine("<div id='DivDashBoardOP' class='LGShadow'  >")
            ' A hidden tab labelled Summary Information is written first inside the outer
            ' dashboard div, whatever FilterBy is.
            _sbAppointment.AppendLine("   	<div id='DivRight1' class='Sidetab' style='display:none'   >Summary Information</div>")
            If FilterBy = "NPRE" Or FilterBy = "ALL" Or FilterBy = "IPRE" Or FilterBy = "EPRE" Then


                ' The heading carries a small maximize icon with its own id,
                ' btnMaxMinOpPendingList, separate from the one on the second table.
                _sbAppointment.AppendLine("   <h1>Pending Pre-Approval Requests <img id='btnMaxMinOpPendingList' src='../img/Maximize16.png' class='NewButton' style='width:10px;height:10px;float:right;  margin-top: 5px;margin-right: 3px;' title='Maximize'> </h1>")
                ' DivOutPatListPending wraps only this table and is closed right after its tbody
                ' ends.
                _sbAppointment.AppendLine("   	<div id='DivOutPatListPending'   >")
                ' The pending table has the id tblOpWaiting. The second table uses tblFBCompleted,
                ' so the two can be addressed separately.
                _sbAppointment.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblOpWaiting'>")
                _sbAppointment.AppendLine("    <thead>")
                _sbAppointment.AppendLine("      <tr>")
                ' The header has 23 columns, many of them blank spacers. Every row below writes
                ' one cell per column in this same order, so data stays under its heading.
                _sbAppointment.AppendLine("        <th align='center'>Sl#</th>")
                _sbAppointment.AppendLine("        <th>Patient ID</th>")
                _sbAppointment.AppendLine("        <th>Patient Name</th>")
                _sbAppointment.AppendLine("        <th>&nbsp;&nbsp;</th>")
                _sbAppointment.AppendLine("        <th>TPA  </th>")
                _sbAppointment.AppendLine("        <th>&nbsp;&nbsp;</th>")
                _sbAppointment.AppendLine("        <th>Insurance </th>")
                _sbAppointment.AppendLine("        <th>&nbsp;&nbsp;</th>")
                _sbAppointment.AppendLine("        <th>Policy </th>")
                _sbAppointment.AppendLine("        <th>&nbsp;&nbsp;</th>")
                _sbAppointment.AppendLine("        <th>&nbsp;&nbsp;</th>")
                _sbAppointment.AppendLine("        <th>Policy/Card No</th>")
                _sbAppointment.AppendLine("        <th>&nbsp;&nbsp;</th>")
                _sbAppointment.AppendLine("        <th>Doctor</th>")
                _sbAppointment.AppendLine("        <th>&nbsp;&nbsp;</th>")
                _sbAppointment.AppendLine("        <th>Bed No</th>")
                _sbAppointment.AppendLine("        <th>&nbsp;&nbsp;</th>")
                _sbAppointment.AppendLine("        <th>&nbsp;&nbsp;</th>")
                _sbAppointment.AppendLine("        <th style='text-align: right;'>Req. Amt</th>")
                _sbAppointment.AppendLine("        <th>&nbsp;&nbsp;</th>")
                _sbAppointment.AppendLine("        <th>&nbsp;&nbsp;</th>")
                _sbAppointment.AppendLine("        <th>Status</th>")
                _sbAppointment.AppendLine("        <th>Info</th>")
                _sbAppointment.AppendLine("      </tr>")
                _sbAppointment.AppendLine("     </thead>")
                _sbAppointment.AppendLine("     <tbody >")
                ' Resetting here matters because i is also the test for the "no rows" placeholder
                ' after the loop.
                i = 0
                ' IIf evaluates both arguments, so Select runs even for "ALL": the filter letter
                ' is then "A" and that result is discarded. The value is either the whole Rows
                ' collection or a filtered DataRow array, and For Each walks either one
                ' late-bound. Substring is reached only inside this block, where FilterBy is one
                ' of the listed codes.
                For Each dr As DataRow In IIf(FilterBy = "ALL", dtPreReq.Rows, dtPreReq.Select("PreReqStatus='" & FilterBy.Substring(0, 1) & "'"))
                    ' The serial is the row's position within the filtered set, not a stored
                    ' request number. For example, the third matching row shows 3.
                    i = i + 1
                    _sbAppointment.AppendLine("<tr>")

                    ' The serial is concatenated as a number and needs no encoding.
                    _sbAppointment.AppendLine("<td>" & i & "</td>")
                    ' The same PatientNo value is repeated later in the PLink cell's data-ptno
                    ' attribute.
                    _sbAppointment.AppendLine("<td>" & HtmlText(dr("PatientNo")) & "</td>")
                    ' The patient cell holds the photo, the salutation and name, and an optional E
                    ' badge, all inside one td.
                    _sbAppointment.AppendLine("<td style='font-weight:bold;vertical-align:middle;text-overflow: ellipsis;max-width: 100px;' class='PInfoTd' valign='middle'>")
                    ' A null PATIENTPHOTO falls back to a fixed placeholder image, so every row
                    ' still shows an image.
                    If IsDBNull(dr("PATIENTPHOTO")) Then
                        ' The placeholder image gets no vertical-align style, unlike the real
                        ' photo branch.
                        _sbAppointment.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                    Else
                        ' The photo column holds a file name under the PatientPhoto folder of
                        ' WebImagePath. A null value falls back to the placeholder image.
                        _sbAppointment.AppendLine("<img src='" & _objHospset.WebImagePath & "/PatientPhoto/" & HtmlText(dr("PATIENTPHOTO")) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                    End If
                    ' Dots are stripped from the salutation before ". " is added, so "Mr." and
                    ' "Mr" both print "Mr. ". A null salutation leaves a bare ". " before the
                    ' name.
                    _sbAppointment.AppendLine(HtmlText(dr("SalDesc").ToString.Replace(".", "")) & ". " & HtmlText(dr("PatientName")))
                    ' Proper-casing makes the VIP check below case-insensitive: "VI" and "vi" both
                    ' become "Vi".
                    Dim Ptype = IIf(IsDBNull(dr("PType")), "", StrConv(dr("PType").ToString(), VbStrConv.ProperCase))
                    ' ExtendStatus "E" adds an "E" badge after the patient name.
                    If dr("ExtendStatus") = "E" Then
                        ' The badge is a span inside the name cell, so it adds no column to the
                        ' row.
                        _sbAppointment.AppendLine(" <span class='UserName span1' >E</span>")
                    End If
                    ' This closes the name cell opened with the PInfoTd class.
                    _sbAppointment.AppendLine("</td>")

                    ' This spacer sits under the blank header that follows Patient Name.
                    _sbAppointment.AppendLine("<td style='width:5px'></td>")
                    Dim strAgeYrs As String = ""
                    If Not IsDBNull(dr("YearAge")) AndAlso dr("YearAge") > 0 Then
                        strAgeYrs = "<span style='color:orangered;'>" & dr("YearAge") & "</span>" & "Y "
                    End If
                    If Not IsDBNull(dr("MonthAge")) AndAlso dr("MonthAge") > 0 Then
                        strAgeYrs = strAgeYrs & "<span style='color:orangered;'>" & dr("MonthAge") & "</span>" & "M "
                    End If
                    If Not IsDBNull(dr("DayAge")) AndAlso dr("DayAge") > 0 Then
                        strAgeYrs = strAgeYrs & "<span style='color:orangered;'>" & dr("DayAge") & "</span>" & "D"
                    End If
                    ' A null TpaName still produces exactly one cell, so the TPA column stays
                    ' aligned.
                    If Not IsDBNull(dr("TpaName")) Then
                        ' Proper-casing turns "ABC ASSIST" into "Abc Assist". The length check
                        ' runs on this converted text, which has the same length as the original.
                        Dim strCompName = StrConv(dr("TpaName"), VbStrConv.ProperCase)
                        If strCompName.Length > 10 Then
                            ' TPA names over 10 characters show the first 10 plus "...", with the
                            ' full name in the title tooltip.
                            _sbAppointment.AppendLine("<td title='" & HtmlText(StrConv(dr("TpaName"), VbStrConv.ProperCase)) & "'>" & HtmlText(strCompName.Substring(0, 10)) & "...</td>")
                        Else
                            ' Names of 10 characters or fewer are shown whole, with no tooltip.
                            _sbAppointment.AppendLine("<td>" & HtmlText(StrConv(dr("TpaName"), VbStrConv.ProperCase)) & "</td>")
                        End If
                    Else
                        ' The null branch still emits one cell so later columns stay under their
                        ' headers.
                        _sbAppointment.AppendLine("<td style='width:5px'></td>")
                    End If


                    ' This spacer follows the TPA column, matching the blank header after TPA.
                    _sbAppointment.AppendLine("<td style='width:5px'></td>")
                    ' A null InsDesc writes a single narrow empty cell in place of the insurance
                    ' column.
                    If Not IsDBNull(dr("InsDesc")) Then
                        ' The length is measured on the raw description, and this table shows it
                        ' without proper-casing in both branches.
                        Dim strDescrpt = dr("InsDesc").ToString
                        If strDescrpt.Length > 20 Then
                            ' Descriptions over 20 characters are not cut in code. The only
                            ' difference from the short branch is the title tooltip carrying the
                            ' full text.
                            _sbAppointment.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;' title='" & HtmlText(dr("InsDesc")) & "'>" & HtmlText(strDescrpt) & "</td>")
                        Else
                            ' Descriptions of 20 characters or fewer get the same styled cell
                            ' without a title attribute.
                            _sbAppointment.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;'>" & HtmlText(dr("InsDesc")) & "</td>")
                        End If
                    Else
                        ' This empty cell keeps the Insurance column aligned when the description
                        ' is null.
                        _sbAppointment.AppendLine("<td style='width:5px'></td>")
                    End If
                    ' This spacer sits under the blank header that follows Insurance.
                    _sbAppointment.AppendLine("<td style='width:5px'></td>")

                    ' In this table a null PolicyName writes two cells, matching the policy cell
                    ' plus the spacer written in the non-null branch.
                    If Not IsDBNull(dr("PolicyName")) Then
                        ' For example, "GOLD FAMILY PLAN" becomes "Gold Family Plan" (16
                        ' characters), which takes the short branch and gets no tooltip.
                        Dim strPolicy = StrConv(dr("PolicyName"), VbStrConv.ProperCase)
                        If strPolicy.Length > 20 Then
                            ' The long branch shows the full proper-cased name. Only the title
                            ' attribute is added, and the opening tag and text are closed on the
                            ' following line.
                            _sbAppointment.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;' title='" & HtmlText(StrConv(dr("PolicyName"), VbStrConv.ProperCase)) & "'>" & HtmlText(strPolicy))
                            _sbAppointment.AppendLine("</td>")
                        Else
                            ' The trailing empty-string concatenation adds nothing. The cell is
                            ' closed on the next line.
                            _sbAppointment.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;'>" & HtmlText(StrConv(dr("PolicyName"), VbStrConv.ProperCase)) & "")
                            _sbAppointment.AppendLine("</td>")
                        End If
                        ' This spacer belongs to the policy column pair. That is why the null
                        ' branch below writes two cells instead of one.
                        _sbAppointment.AppendLine("<td style='width:5px'></td>")
                    Else
                        ' Two empty cells stand in for the missing policy cell and its spacer.
                        _sbAppointment.AppendLine("<td style='width:5px'></td>")
                        _sbAppointment.AppendLine("<td style='width:5px'></td>")
                    End If

                    ' Cleared before the row's data attributes are rebuilt further down.
                    PatLink = ""

                    ' This is the second of the two blank headers between Policy and Policy/Card
                    ' No.
                    _sbAppointment.AppendLine("<td style='width:5px'></td>")
                    ' Policy numbers are upper-cased here but proper-cased in the processed table.
                    _sbAppointment.AppendLine("<td>" & HtmlText(StrConv(dr("PolicyNo").ToString, VbStrConv.Uppercase)) & "</td>")
                    ' A 3px spacer separates the card number from the doctor column.
                    _sbAppointment.AppendLine("<td  style='width:3px'></td>")
                    'GET DOCTOR NAME
                    If Not IsDBNull(dr("DoctorName")) Then
                        ' The 20-character cut below is measured on the proper-cased name, which
                        ' is the same length as the stored one.
                        Dim strDName = StrConv(dr("DoctorName"), VbStrConv.ProperCase)
                        If strDName.Length > 20 Then
                            ' Doctor names over 20 characters show 20 plus "...", with the full
                            ' name in the title.
                            _sbAppointment.AppendLine("<td title='" & HtmlText(StrConv(dr("DoctorName"), VbStrConv.ProperCase)) & "'>" & HtmlText(strDName.Substring(0, 20)) & "...</td>")
                        Else
                            ' Names of 20 characters or fewer show whole with no tooltip.
                            _sbAppointment.AppendLine("<td >" & HtmlText(StrConv(dr("DoctorName"), VbStrConv.ProperCase)) & "</td>")
                        End If
                    Else
                        ' A null doctor name still emits one cell to hold the Doctor column.
                        _sbAppointment.AppendLine("<td style='width:5px'></td>")
                    End If
                    ' This spacer sits under the blank header after Doctor.
                    _sbAppointment.AppendLine("<td style='width:5px'></td>")
                    ' BedNo is shown as stored, passed through HtmlText, with no casing change.
                    If Not IsDBNull(dr("BedNo")) Then
                        ' This is the only place in the pending table where the bed number
                        ' appears.
                        _sbAppointment.AppendLine("<td>" & HtmlText(dr("BedNo")) & "</td>")
                    Else
                        ' A null bed number writes a narrow empty cell so that Req. Amt stays in
                        ' place.
                        _sbAppointment.AppendLine("<td style='width:5px'></td>")
                    End If
                    ' Two narrow spacers fill the two blank headers before Req. Amt.
                    _sbAppointment.AppendLine("<td style='width:2px'></td>")
                    _sbAppointment.AppendLine("<td style='width:1px'></td>")
                    ' Val reads the leading number of the string with '.' as decimal separator and
                    ' gives 0 for an empty string. A null amount therefore prints as 0 in
                    ' FormatDecimal, and "1500.50" becomes 1500.5 before formatting.
                    _sbAppointment.AppendLine("<td style='text-align:right'>" & Format(Val(dr("PreReqAmnt").ToString), FormatDecimal) & "</td>")
                    ' This spacer sits between the amount and the PLink cell.
                    _sbAppointment.AppendLine("<td style='width:4px'></td>")
                    ' The PLink cell carries the patient number, request serial and status letter
                    ' as data attributes. Each value is encoded because it sits inside a
                    ' single-quoted attribute.
                    PatLink = "data-ptno='" & HtmlText(dr("PatientNo")) & "'"
                    ' The three attributes are concatenated directly onto one another, in this
                    ' order: ptno, ReqNo, screen.
                    PatLink = PatLink & "data-ReqNo='" & HtmlText(dr("PreReqSlNo")) & "'"
                    ' data-screen carries the raw status letter, the same value the status and
                    ' info cells below branch on.
                    PatLink = PatLink & "data-screen='" & HtmlText(dr("PreReqStatus")) & "'"
                    ' The PLink cell has no visible content. Its class and data attributes are
                    ' what identify the row's patient, request and status, and it sits under a
                    ' blank header.
                    _sbAppointment.AppendLine("<td class='PLink' " & PatLink & "  style='width:5px'></td>")

                    ' The status chain maps each of nine letters to a label cell. A status outside
                    ' N, S, A, R, Q, D, I, E and W writes no cell here.
                    If dr("PreReqStatus") = "N" Then
                        ' N (Pending), S, A and R use their classes alone. The query statuses
                        ' further down add inline backgrounds marked !important.
                        _sbAppointment.AppendLine("<td><div class='Completed RowLegend' title='Pending'>Pending</div></td>")
                    ElseIf dr("PreReqStatus") = "S" Then
                        ' S shows as Sent with the Consulted class.
                        _sbAppointment.AppendLine("<td><div class='Consulted RowLegend' title='Sent' >Sent</div></td>")
                    ElseIf dr("PreReqStatus") = "A" Then
                        _sbAppointment.AppendLine("<td><div class='Arrived RowLegend' title='Approved' >Approved</div></td>")
                    ElseIf dr("PreReqStatus") = "R" Then
                        _sbAppointment.AppendLine("<td><div class='Pre-Consult RowLegend' title='Rejected' >Rejected</div></td>")
                    ElseIf dr("PreReqStatus") = "Q" Then
                        ' The four query statuses share the Pre-Consult class and are told apart
                        ' only by their inline background colour.
                        _sbAppointment.AppendLine("<td><div class='Pre-Consult RowLegend' title='External Query Asked' style='background:coral !important'>Ext. Query Asked</div></td>")
                    ElseIf dr("PreReqStatus") = "D" Then
                        _sbAppointment.AppendLine("<td><div class='Pre-Consult RowLegend' title='External Query Replied' style='background:aquamarine !important'>Ext. Query Replied</div></td>")
                    ElseIf dr("PreReqStatus") = "I" Then
                        _sbAppointment.AppendLine("<td><div class='Pre-Consult RowLegend' title='Internal Query Asked' style='background:#BEF781 !important'>Int. Query Asked</div></td>")
                    ElseIf dr("PreReqStatus") = "E" Then
                        _sbAppointment.AppendLine("<td><div class='Pre-Consult RowLegend' title='Internal Query Replied' style='background:rgba(88, 77, 252, 0.39) !important'>Int. Query Replied</div></td>")
                    ElseIf dr("PreReqStatus") = "W" Then
                        ' W, External Query Submitted, is the last letter in the chain and uses a
                        ' grey background.
                        _sbAppointment.AppendLine("<td><div class='Pre-Consult RowLegend' title='External Query Submitted' style='background: #CCC !important'>Ext. Query Submitted</div></td>")
                    End If

                    ' The Info cell holds the VIP icon, if any, followed by a status-specific
                    ' note.
                    _sbAppointment.AppendLine("<td>")

                    ' Only "Vi" and "Vv", after proper-casing, select the VIP and VVIP icons.
                    ' Other values show none.
                    If Ptype = "Vi" Then
                        ' The VIP and VVIP icons are exclusive: a row shows at most one of them.
                        _sbAppointment.AppendLine(" <img src='../Img/vip.png' title='' style=' '>")
                    ElseIf Ptype = "Vv" Then
                        _sbAppointment.AppendLine(" <img src='../Img/vvip.png' title='' style=' '>")
                    End If
                    ' N, S, A and R have no query party, so they get spacing only.
                    If dr("PreReqStatus") = "N" Then
                        ' These four statuses only add two non-breaking spaces after the icon.
                        _sbAppointment.AppendLine("&nbsp;&nbsp;")
                    ElseIf dr("PreReqStatus") = "S" Then
                        _sbAppointment.AppendLine("&nbsp;&nbsp;")
                    ElseIf dr("PreReqStatus") = "A" Then
                        _sbAppointment.AppendLine("&nbsp;&nbsp;")
                    ElseIf dr("PreReqStatus") = "R" Then
                        _sbAppointment.AppendLine("&nbsp;&nbsp;")
                    ElseIf dr("PreReqStatus") = "Q" Then
                        ' A null IQC_QUERYASKTO is mapped to an empty string, so none of I, D or N
                        ' matches and no party label is written. The letters map to Insurance,
                        ' Doctor and Nurse in all four query statuses.
                        If IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "I" Then
                            _sbAppointment.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Asked To' style='background:aliceblue;width:8px !important'>Insurance</div>")
                        ElseIf IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "D" Then
                            _sbAppointment.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Asked To' style='background:#FFE87C;width:8px !important'>Doctor</div>")
                        ElseIf IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "N" Then
                            _sbAppointment.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Asked To' style='background:cornsilk;width:8px !important'>Nurse</div>")
                        End If
                    ElseIf dr("PreReqStatus") = "D" Then
                        ' For D the labels are identical to Q. Only the title changes from Asked
                        ' To to Replied From.
                        If IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "I" Then
                            _sbAppointment.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Replied From' style='background:aliceblue;width:8px !important'>Insurance</div>")
                        ElseIf IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "D" Then
                            _sbAppointment.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Replied From' style='background:#FFE87C;width:8px !important'>Doctor</div>")
                        ElseIf IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "N" Then
                            _sbAppointment.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Replied From' style='background:cornsilk;width:8px !important'>Nurse</div>")
                        End If
                    ElseIf dr("PreReqStatus") = "I" Then
                        ' The internal query statuses reuse the same party letters and colours as
                        ' the external ones.
                        If IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "I" Then
                            _sbAppointment.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Asked To' style='background:aliceblue;width:8px !important'>Insurance</div>")
                        ElseIf IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "D" Then
                            _sbAppointment.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Asked To' style='background:#FFE87C;width:8px !important'>Doctor</div>")
                        ElseIf IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "N" Then
                            _sbAppointment.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Asked To' style='background:cornsilk;width:8px !important'>Nurse</div>")
                        End If
                    ElseIf dr("PreReqStatus") = "E" Then
                        ' E mirrors D with the Internal title. W has no branch here, so a W row's
                        ' Info cell shows only the VIP icon if there is one.
                        If IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "I" Then
                            _sbAppointment.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Replied From' style='background:aliceblue;width:8px !important'>Insurance</div>")
                        ElseIf IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "D" Then
                            _sbAppointment.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Replied From' style='background:#FFE87C;width:8px !important'>Doctor</div>")
                        ElseIf IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "N" Then
                            _sbAppointment.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Replied From' style='background:cornsilk;width:8px !important'>Nurse</div>")
                        End If
                    End If

                    ' This closes the Info cell, which is written for every row regardless of
                    ' status.
                    _sbAppointment.AppendLine("</td>")
                    ' Each row is closed here before the loop moves to the next DataRow.
                    _sbAppointment.AppendLine("</tr>")
                Next
                ' i counts rows written for this table, so the placeholder row also appears when
                ' FilterBy matched nothing.
                If i = 0 Then
                    ' The placeholder row is a single cell spanning the table, centred.
                    _sbAppointment.AppendLine("<tr>")
                    ' The colspan lets this one cell stretch across the table's columns.
                    _sbAppointment.AppendLine("<td colspan='24' style='text-align:center'>No Pending Pre-Approval Requests !</td>")
                    _sbAppointment.AppendLine("</tr>")
                End If

                ' tbody and table are closed together on one line.
                _sbAppointment.AppendLine("        </tbody></table>")
                ' This closes DivOutPatListPending. The outer DivDashBoardOP stays open until
                ' after the second table.
                _sbAppointment.AppendLine("    </div>")
            End If
            ''Ending Of Pending Pre-Request Lists
            ''Starting Of Completed Pre-Request Lists
            dtViewOption = _inscBLL.GetInsurancePreRequestList(_dtFDate, _dtTDate, Status, "")


            ' dtViewOption is loaded above even when this block is skipped, because the summary
            ' counts for S, A, R, Q, D and W read from it.
            If FilterBy = "ALL" Or FilterBy = "APRE" Or FilterBy = "SPRE" Or FilterBy = "RPRE" Or FilterBy = "QPRE" Or FilterBy = "DPRE" Or FilterBy = "WPRE" Then
                ' The second table is written for ALL or the codes A, S, R, Q, D and W, which are
                ' the statuses counted from dtViewOption.
                _sbAppointment.AppendLine("   <h1>Pre-Approval Requests <img id='btnMaxMinOpCompletedList' src='../img/Maximize16.png' class='NewButton' style='width:10px;height:10px;float:right;  margin-top: 7px;margin-right: 3px;' title='Maximize'></h1>")
                ' DivOutPatListCompleted wraps only this table, mirroring the pending table's
                ' wrapper.
                _sbAppointment.AppendLine("   	<div id='DivOutPatListCompleted'  >")
                ' The id tblFBCompleted distinguishes this table from tblOpWaiting.
                _sbAppointment.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblFBCompleted'>")
                _sbAppointment.AppendLine("    <thead>")
                _sbAppointment.AppendLine("      <tr>")
                ' This header has 25 columns: it adds two blank columns after Patient Name, an
                ' Appr. Amt column and a trailing blank column.
                _sbAppointment.AppendLine("        <th align='center'>Sl#</th>")
                _sbAppointment.AppendLine("        <th>Patient ID</th>")
                _sbAppointment.AppendLine("        <th>Patient Name</th>")
                _sbAppointment.AppendLine("        <th>&nbsp;&nbsp;</th>")
                _sbAppointment.AppendLine("        <th>&nbsp;&nbsp;</th>")
                _sbAppointment.AppendLine("        <th>TPA  </th>")
                _sbAppointment.AppendLine("        <th>&nbsp;&nbsp;</th>")
                _sbAppointment.AppendLine("        <th>Insurance</th>")
                _sbAppointment.AppendLine("        <th>&nbsp;&nbsp;</th>")
                _sbAppointment.AppendLine("        <th>Policy</th>")
                _sbAppointment.AppendLine("        <th>&nbsp;&nbsp;</th>")
                _sbAppointment.AppendLine("        <th>Policy/Card No</th>")
                _sbAppointment.AppendLine("        <th>&nbsp;</th>")
                _sbAppointment.AppendLine("        <th>Doctor </th>")
                _sbAppointment.AppendLine("        <th>&nbsp;&nbsp;</th>")
                _sbAppointment.AppendLine("        <th>Bed No</th>")
                _sbAppointment.AppendLine("        <th>&nbsp;&nbsp;</th>")
                _sbAppointment.AppendLine("        <th style='text-align: right;'>Req. Amt</th>")
                _sbAppointment.AppendLine("        <th>&nbsp;&nbsp;</th>")
                ' Appr. Amt exists only in this table. Its cells are right-aligned like Req. Amt.
                _sbAppointment.AppendLine("        <th style='text-align: right;'>Appr. Amt</th>")
                _sbAppointment.AppendLine("        <th>&nbsp;&nbsp;</th>")
                _sbAppointment.AppendLine("        <th>&nbsp;&nbsp;</th>")
                _sbAppointment.AppendLine("        <th>Status</th>")
                _sbAppointment.AppendLine("        <th>Info</th>")
                _sbAppointment.AppendLine("        <th>&nbsp;&nbsp;</th>")
                _sbAppointment.AppendLine("      </tr>")
                _sbAppointment.AppendLine("     </thead>")
                _sbAppointment.AppendLine("     <tbody >")
                ' Reset so the serial and the empty-table check count only this table's rows.
                i = 0
                ' Same selection as the pending table. Here "ALL" lists every row of dtViewOption,
                ' whatever its status.
                For Each dr As DataRow In IIf(FilterBy = "ALL", dtViewOption.Rows, dtViewOption.Select("PreReqStatus='" & FilterBy.Substring(0, 1) & "'"))
                    ' Numbering restarts at 1 here because of the reset above.
                    i = i + 1
                    _sbAppointment.AppendLine("<tr>")

                    ' The first cells repeat the pending table's layout: serial, patient number
                    ' and patient cell.
                    _sbAppointment.AppendLine("<td>" & i & "</td>")
                    ' PatientNo is again reused below in the PLink cell's data-ptno attribute.
                    _sbAppointment.AppendLine("<td>" & HtmlText(dr("PatientNo")) & "</td>")
                    ' Same patient cell as the pending table: photo, salutation with name, and the
                    ' optional E badge.
                    _sbAppointment.AppendLine("<td style='font-weight:bold;vertical-align:middle;text-overflow: ellipsis;max-width: 100px;' class='PInfoTd' valign='middle'>")
                    ' The photo rule is the same: a null PATIENTPHOTO falls back to the
                    ' placeholder image.
                    If IsDBNull(dr("PATIENTPHOTO")) Then
                        _sbAppointment.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                    Else
                        _sbAppointment.AppendLine("<img src='" & _objHospset.WebImagePath & "/PatientPhoto/" & HtmlText(dr("PATIENTPHOTO")) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")
                    End If
                    ' The salutation dot-stripping rule is the same as in the pending table.
                    _sbAppointment.AppendLine(HtmlText(dr("SalDesc").ToString.Replace(".", "")) & ". " & HtmlText(dr("PatientName")))
                    ' Ptype is proper-cased so that the later "Vi" and "Vv" checks match either
                    ' case.
                    Dim Ptype = IIf(IsDBNull(dr("PType")), "", StrConv(dr("PType").ToString(), VbStrConv.ProperCase))
                    ' The E badge appears only when ExtendStatus is "E".
                    If dr("ExtendStatus") = "E" Then
                        _sbAppointment.AppendLine(" <span class='UserName span1' >E</span>")
                    End If
                    ' This closes the patient cell.
                    _sbAppointment.AppendLine("</td>")

                    ' This spacer and the one at the next table cell fill the two blank headers
                    ' between Patient Name and TPA.
                    _sbAppointment.AppendLine("<td style='width:5px'></td>")
                    Dim strAgeYrs As String = ""
                    If Not IsDBNull(dr("YearAge")) AndAlso dr("YearAge") > 0 Then
                        strAgeYrs = "<span style='color:orangered;'>" & dr("YearAge") & "</span>" & "Y "
                    End If
                    If Not IsDBNull(dr("MonthAge")) AndAlso dr("MonthAge") > 0 Then
                        strAgeYrs = strAgeYrs & "<span style='color:orangered;'>" & dr("MonthAge") & "</span>" & "M "
                    End If
                    If Not IsDBNull(dr("DayAge")) AndAlso dr("DayAge") > 0 Then
                        strAgeYrs = strAgeYrs & "<span style='color:orangered;'>" & dr("DayAge") & "</span>" & "D"
                    End If
                    ' This is the second spacer before TPA, which exists only in this table.
                    _sbAppointment.AppendLine("<td style='width:5px'></td>")
                    ' A null TpaName still writes one cell to hold the TPA column.
                    If Not IsDBNull(dr("TpaName")) Then
                        Dim strCompName = StrConv(dr("TpaName"), VbStrConv.ProperCase)
                        If strCompName.Length > 10 Then
                            ' Here a name over 10 characters is cut to 7 plus "...", so the
                            ' visible text stays 10 characters wide. A 15-character name shows 7
                            ' letters and "...".
                            _sbAppointment.AppendLine("<td title='" & HtmlText(StrConv(dr("TpaName"), VbStrConv.ProperCase)) & "'>" & HtmlText(strCompName.Substring(0, 7)) & "...</td>")
                        Else
                            ' Unlike the pending table, the short branch here also carries a title
                            ' attribute with the full name.
                            _sbAppointment.AppendLine("<td title='" & HtmlText(StrConv(dr("TpaName"), VbStrConv.ProperCase)) & "'>" & HtmlText(strCompName) & "</td>")
                        End If
                    Else
                        ' A narrow empty cell stands in for a null TPA name.
                        _sbAppointment.AppendLine("<td style='width:5px'></td>")
                    End If


                    ' This spacer sits under the blank header before Insurance.
                    _sbAppointment.AppendLine("<td style='width:5px'></td>")
                    ' A non-null InsDesc writes its cell plus a trailing spacer. A null one writes
                    ' two empty cells, so the count matches either way.
                    If Not IsDBNull(dr("InsDesc")) Then
                        ' As in the pending table, the length is measured on the stored text, not
                        ' the proper-cased text.
                        Dim strDescrpt = dr("InsDesc").ToString
                        If strDescrpt.Length > 20 Then
                            ' This adds only a line break to the markup and does not change the
                            ' rendered table.
                            _sbAppointment.AppendLine()
                            ' The tooltip is proper-cased here while the cell shows the
                            ' description as stored.
                            _sbAppointment.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;' title='" & HtmlText(StrConv(dr("InsDesc"), VbStrConv.ProperCase)) & "'>" & HtmlText(strDescrpt))
                            _sbAppointment.AppendLine("</td>")
                        Else
                            ' Again only a markup line break, with no rendered effect.
                            _sbAppointment.AppendLine()
                            _sbAppointment.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;'>")
                            ' The short branch proper-cases the visible text. The long branch
                            ' above shows the stored text and proper-cases only the tooltip.
                            _sbAppointment.AppendLine(HtmlText(StrConv(dr("InsDesc"), VbStrConv.ProperCase)))
                            _sbAppointment.AppendLine("</td>")
                        End If
                        ' This spacer belongs to the insurance pair. That is why the null branch
                        ' writes two cells.
                        _sbAppointment.AppendLine("<td style='width:5px'></td>")
                    Else
                        ' Two empty cells replace the insurance cell and its spacer.
                        _sbAppointment.AppendLine("<td style='width:5px'></td>")
                        _sbAppointment.AppendLine("<td style='width:5px'></td>")
                    End If


                    ' ToString turns a null PolicyName into an empty string, so this table needs
                    ' no null branch. A null policy yields an empty styled cell.
                    Dim strPolicy = StrConv(dr("PolicyName").ToString, VbStrConv.ProperCase)
                    ' Over 20 characters only adds the title. The text itself is not shortened.
                    If strPolicy.Length > 20 Then
                        ' The opening tag and the proper-cased text are closed on the following
                        ' line.
                        _sbAppointment.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;' title='" & HtmlText(StrConv(dr("PolicyName").ToString, VbStrConv.ProperCase)) & "'>" & HtmlText(strPolicy) & "")
                        _sbAppointment.AppendLine("</td>")
                    Else
                        ' Short policy names get the same styled cell without a tooltip.
                        _sbAppointment.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;' >" & HtmlText(StrConv(dr("PolicyName").ToString, VbStrConv.ProperCase)) & "")
                        _sbAppointment.AppendLine("</td>")
                    End If

                    ' This single spacer sits under the blank header between Policy and
                    ' Policy/Card No.
                    _sbAppointment.AppendLine("<td style='width:5px'></td>")

                    ' Cleared before this row's data attributes are built.
                    PatLink = ""

                    ' Proper-casing changes letter case only. For example, "AB12CD9" becomes
                    ' "Ab12cd9", and its length of 7 keeps it in the short branch.
                    Dim strPolicyno = StrConv(dr("PolicyNo").ToString, VbStrConv.ProperCase)
                    If strPolicyno.Length > 10 Then
                        ' Policy numbers over 10 characters are cut to 10 with no "...", and the
                        ' full value stays in the title.
                        _sbAppointment.AppendLine("<td title='" & HtmlText(StrConv(dr("PolicyNo").ToString, VbStrConv.ProperCase)) & "'>" & HtmlText(strPolicyno.Substring(0, 10)) & "</td>")
                    Else
                        ' Numbers of 10 characters or fewer show whole with no tooltip.
                        _sbAppointment.AppendLine("<td >" & HtmlText(StrConv(dr("PolicyNo").ToString, VbStrConv.ProperCase)) & "</td>")
                    End If

                    ' A 4px spacer separates the card number from the doctor column.
                    _sbAppointment.AppendLine("<td style='width:4px'></td>")
                    'GET DOCTOR NAME
                    If Not IsDBNull(dr("DoctorName")) Then
                        ' The doctor cell follows the same 20-character cut and tooltip rule as
                        ' the pending table.
                        Dim strDName = StrConv(dr("DoctorName"), VbStrConv.ProperCase)
                        If strDName.Length > 20 Then
                            _sbAppointment.AppendLine("<td title='" & HtmlText(StrConv(dr("DoctorName"), VbStrConv.ProperCase)) & "'>" & HtmlText(strDName.Substring(0, 20)) & "...</td>")
                        Else
                            _sbAppointment.AppendLine("<td >" & HtmlText(StrConv(dr("DoctorName"), VbStrConv.ProperCase)) & "</td>")
                        End If

                    Else
                        ' A null doctor name writes one empty cell to keep the Doctor column
                        ' aligned.
                        _sbAppointment.AppendLine("<td style='width:5px'></td>")
                    End If
                    ' This spacer sits under the blank header after Doctor.
                    _sbAppointment.AppendLine("<td style='width:5px'></td>")
                    ' Unlike the pending table, a null bed number here writes a plain empty cell
                    ' with no width style.
                    If Not IsDBNull(dr("BedNo")) Then
                        _sbAppointment.AppendLine("<td>" & HtmlText(dr("BedNo")) & "</td>")
                    Else
                        ' This keeps the Bed No column in place for null values.
                        _sbAppointment.AppendLine("<td></td>")
                    End If
                    ' A 3px spacer separates the bed number from Req. Amt.
                    _sbAppointment.AppendLine("<td style='width:3px'></td>")
                    ' The requested amount is formatted exactly as in the pending table.
                    _sbAppointment.AppendLine("<td style='text-align:right'>" & Format(Val(dr("PreReqAmnt").ToString), FormatDecimal) & "</td>")
                    _sbAppointment.AppendLine("<td style='width:4px'></td>")
                    ' The approved amount follows the same Val and FormatDecimal rule, so a null
                    ' ApprAmnt shows as 0.
                    _sbAppointment.AppendLine("<td style='text-align:right'>" & Format(Val(dr("ApprAmnt").ToString), FormatDecimal) & "</td>")
                    ' This spacer sits between Appr. Amt and the PLink cell.
                    _sbAppointment.AppendLine("<td style='width:4px'></td>")
                    ' The attributes are rebuilt from this row's values, in the same order as in
                    ' the pending table.
                    PatLink = "data-ptno='" & HtmlText(dr("PatientNo")) & "'"
                    PatLink = PatLink & "data-ReqNo='" & HtmlText(dr("PreReqSlNo")) & "'"
                    PatLink = PatLink & "data-screen='" & HtmlText(dr("PreReqStatus")) & "'"
                    ' An empty PLink cell under a blank header, carrying the row's identifying
                    ' data attributes.
                    _sbAppointment.AppendLine("<td class='PLink' " & PatLink & "  style='width:5px'></td>")

                    ' Same nine-letter mapping and colours as the pending table. An unlisted
                    ' status again writes no status cell.
                    If dr("PreReqStatus") = "N" Then
                        _sbAppointment.AppendLine("<td><div class='Completed RowLegend' title='Pending'>Pending</div></td>")
                    ElseIf dr("PreReqStatus") = "S" Then
                        _sbAppointment.AppendLine("<td><div class='Consulted RowLegend' title='Sent'>Sent</div></td>")
                    ElseIf dr("PreReqStatus") = "A" Then
                        _sbAppointment.AppendLine("<td><div class='Arrived RowLegend' title='Approved'>Approved</div></td>")
                    ElseIf dr("PreReqStatus") = "R" Then
                        _sbAppointment.AppendLine("<td><div class='Pre-Consult RowLegend' title='Rejected'>Rejected</div></td>")
                    ElseIf dr("PreReqStatus") = "Q" Then
                        ' Q keeps its coral background, the same as in the pending table.
                        _sbAppointment.AppendLine("<td><div class='Pre-Consult RowLegend' title='External Query Asked' style='background:coral !important'>Ext. Query Asked</div></td>")
                    ElseIf dr("PreReqStatus") = "D" Then
                        _sbAppointment.AppendLine("<td><div class='Pre-Consult RowLegend' title='External Query Replied' style='background:aquamarine !important'>Ext. Query Replied</div></td>")
                    ElseIf dr("PreReqStatus") = "I" Then
                        _sbAppointment.AppendLine("<td><div class='Pre-Consult RowLegend' title='Internal Query Asked' style='background:#BEF781 !important'>Int. Query Asked</div></td>")
                    ElseIf dr("PreReqStatus") = "E" Then
                        _sbAppointment.AppendLine("<td><div class='Pre-Consult RowLegend' title='Internal Query Replied' style='background:rgba(88, 77, 252, 0.39) !important'>Int. Query Replied</div></td>")
                    ElseIf dr("PreReqStatus") = "W" Then
                        ' W is the last status in the chain, with the same grey background.
                        _sbAppointment.AppendLine("<td><div class='Pre-Consult RowLegend' title='External Query Submitted' style='background: #CCC !important'>Ext. Query Submitted</div></td>")
                    End If

                    ' The Info cell content follows the same rules as in the pending table.
                    _sbAppointment.AppendLine("<td>")

                    ' At most one of the VIP or VVIP icons is shown.
                    If Ptype = "Vi" Then
                        _sbAppointment.AppendLine(" <img src='../Img/vip.png' title='' style=' '>")
                    ElseIf Ptype = "Vv" Then
                        _sbAppointment.AppendLine(" <img src='../Img/vvip.png' title='' style=' '>")
                    End If
                    ' N, S, A and R again get only spacing after the icon.
                    If dr("PreReqStatus") = "N" Then
                        _sbAppointment.AppendLine("&nbsp;&nbsp;")
                    ElseIf dr("PreReqStatus") = "S" Then
                        _sbAppointment.AppendLine("&nbsp;&nbsp;")
                    ElseIf dr("PreReqStatus") = "A" Then
                        _sbAppointment.AppendLine("&nbsp;&nbsp;")
                    ElseIf dr("PreReqStatus") = "R" Then
                        _sbAppointment.AppendLine("&nbsp;&nbsp;")
                    ElseIf dr("PreReqStatus") = "Q" Then
                        ' The same null-to-empty mapping applies, so an unset IQC_QUERYASKTO
                        ' writes no party label.
                        If IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "I" Then
                            _sbAppointment.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Asked To' style='background:aliceblue;width:8px  !important'>Insurance</div>")
                        ElseIf IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "D" Then
                            _sbAppointment.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Asked To' style='background:#FFE87C;width:8px !important'>Doctor</div>")
                        ElseIf IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "N" Then
                            _sbAppointment.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Asked To' style='background:cornsilk;width:8px !important'>Nurse</div>")
                        End If
                    ElseIf dr("PreReqStatus") = "D" Then
                        ' D uses the Replied From titles with the same party colours.
                        If IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "I" Then
                            _sbAppointment.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Replied From' style='background:aliceblue;width:8px  !important'>Insurance</div>")
                        ElseIf IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "D" Then
                            _sbAppointment.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Replied From' style='background:#FFE87C;width:8px  !important'>Doctor</div>")
                        ElseIf IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "N" Then
                            _sbAppointment.AppendLine("<div class='Pre-Consult RowLegend' title='External Query Replied From' style='background:cornsilk;width:8px !important'>Nurse</div>")
                        End If
                    ElseIf dr("PreReqStatus") = "I" Then
                        If IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "I" Then
                            _sbAppointment.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Asked To' style='background:aliceblue;width:8px !important'>Insurance</div>")
                        ElseIf IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "D" Then
                            _sbAppointment.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Asked To' style='background:#FFE87C;width:8px !important'>Doctor</div>")
                        ElseIf IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "N" Then
                            _sbAppointment.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Asked To' style='background:cornsilk;width:8px !important'>Nurse</div>")
                        End If
                    ElseIf dr("PreReqStatus") = "E" Then
                        If IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "I" Then
                            _sbAppointment.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Replied From' style='background:aliceblue;width:8px !important'>Insurance</div>")
                        ElseIf IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "D" Then
                            _sbAppointment.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Replied From' style='background:#FFE87C;width:8px !important'>Doctor</div>")
                        ElseIf IIf(IsDBNull(dr("IQC_QUERYASKTO")), "", dr("IQC_QUERYASKTO")) = "N" Then
                            _sbAppointment.AppendLine("<div class='Pre-Consult RowLegend' title='Internal Query Replied From' style='background:cornsilk;width:8px !important'>Nurse</div>")
                        End If
                    End If

                    ' This closes the Info cell.
                    _sbAppointment.AppendLine("</td>")
                    ' This trailing spacer fills the last blank header, which exists only in this
                    ' table.
                    _sbAppointment.AppendLine("<td style='width:6px'></td>")
                    ' This closes the row before the next DataRow is read.
                    _sbAppointment.AppendLine("</tr>")
                Next
                ' Same placeholder rule as the pending table, using the count reset at the start
                ' of this loop.
                If i = 0 Then
                    ' The placeholder row is shown when the filtered set for this table is empty.
                    _sbAppointment.AppendLine("<tr>")
                    ' A single centred cell spans the table.
                    _sbAppointment.AppendLine("<td colspan='28' style='text-align:center'>No  Pre-Approval Requests !</td>")
                    _sbAppointment.AppendLine("</tr>")
                End If

                ' tbody and table close together.
                _sbAppointment.AppendLine("        </tbody></table>")
                ' This closes DivOutPatListCompleted. The outer dashboard div is closed next.
                _sbAppointment.AppendLine("    </div>")
            End If
            ' Closes DivDashBoardOP, which was opened before the pending table.
            _sbAppointment.AppendLine(" </div>")
            'Ending Of Pre-Request Lists
            Dim TotRequestCount As Integer = 0
            ' j holds each status count in turn, and finally the total.
            Dim j As Integer

            ' The summary panel follows both tables and is written whatever FilterBy is.
            _sbAppointment.AppendLine("         <div id='DivRightSummary' class='LGShadow Clsdisplay'  >                  ")
            ' The summary caption holds a positioned image with its own id, imgSummExpand.
            _sbAppointment.AppendLine("         <div id='DivSummaryCap'><img id='imgSummExpand' src='../img/Hide.png' alt='' style='top: 200px;position: absolute;left: -3px;'/></div>                  ")
            _sbAppointment.AppendLine(" 	<h1 style='margin-top: 0px;'>Summary Information</h1>             ")
            ' The summary entries sit in a fixed 392px-high box that scrolls when its content is
            ' taller.
            _sbAppointment.AppendLine("      <!-- Summary Values and Notes -->   <div style='height: 392px;overflow: auto;'>                              ")
            ' Each status gets one SummaryMain block with a count and a note sharing the same
            ' page_code.
            _sbAppointment.AppendLine("     <div class='SummaryMain'>                                        ")
            'SUMMARY FOR NEW
            j = dtPreReq.Select("[PreReqStatus]='N'").Count
            ' Each count is added to the running total right after it is taken. For example, N=3,
            ' I=1, E=0 from dtPreReq plus S=2, A=4, R=0, Q=1, D=0, W=1 from dtViewOption gives 12.
            TotRequestCount = TotRequestCount + j

            ' page_code values are the same four-letter codes FilterBy accepts, so each summary
            ' entry corresponds to one status filter.
            _sbAppointment.AppendLine("     	<div class='SummaryCount' page_code='NPRE'>" & j & "</div>")
            ' The note repeats the count's page_code, so both elements of an entry carry the same
            ' code.
            _sbAppointment.AppendLine("         <div class='SummaryNote' page_code='NPRE'>Pending Pre-Approval Requests</div>          ")
            _sbAppointment.AppendLine("     </div>")

            'SUMMARY FOR SENT
            j = dtViewOption.Select("[PreReqStatus]='S'").Count
            ' The counts are taken from the full fetched tables, not from the FilterBy selection,
            ' so they do not change when a filter is applied.
            TotRequestCount = TotRequestCount + j
            _sbAppointment.AppendLine("     <div class='SummaryMain'>                                        ")
            _sbAppointment.AppendLine("     	<div class='SummaryCount' page_code='SPRE'>" & j & "</div>")
            ' Each note's text matches the label used for that status in the tables' status cells.
            _sbAppointment.AppendLine("         <div class='SummaryNote' page_code='SPRE'>Sent Pre-Approval Requests</div>          ")
            _sbAppointment.AppendLine("     </div>")

            'SUMMARY FOR APPROVED
            j = dtViewOption.Select("[PreReqStatus]='A'").Count
            ' Approved rows are counted only from dtViewOption.
            TotRequestCount = TotRequestCount + j
            _sbAppointment.AppendLine("     <div class='SummaryMain'>                                        ")
            _sbAppointment.AppendLine("     	<div class='SummaryCount' page_code='APRE'>" & j & "</div>")
            _sbAppointment.AppendLine("         <div class='SummaryNote' page_code='APRE'>Approved Pre-Approval Requests</div>        ")
            _sbAppointment.AppendLine("     </div>")

            'SUMMARY FOR REJECTED
            j = dtViewOption.Select("[PreReqStatus]='R'").Count
            ' Rejected rows are counted only from dtViewOption.
            TotRequestCount = TotRequestCount + j
            _sbAppointment.AppendLine("      <div class='SummaryMain'>                                       ")
            _sbAppointment.AppendLine("     	<div class='SummaryCount' page_code='RPRE'>" & j & "</div> ")
            _sbAppointment.AppendLine("         <div class='SummaryNote' page_code='RPRE'>Rejected Pre-Approval Requests</div>        ")
            _sbAppointment.AppendLine("     </div>  ")

            'SUMMARY FOR EQA
            j = dtViewOption.Select("[PreReqStatus]='Q'").Count
            ' External queries asked (Q) are counted from dtViewOption.
            TotRequestCount = TotRequestCount + j
            _sbAppointment.AppendLine("     <div class='SummaryMain'>                                        ")
            _sbAppointment.AppendLine("     	<div class='SummaryCount' page_code='QPRE'>" & j & "</div>")
            _sbAppointment.AppendLine("         <div class='SummaryNote' page_code='QPRE'>Ext. Query Asked</div>  ")
            _sbAppointment.AppendLine("     </div>")

            'SUMMARY FOR EQR
            j = dtViewOption.Select("[PreReqStatus]='D'").Count
            ' External queries replied (D) are counted from dtViewOption.
            TotRequestCount = TotRequestCount + j
            _sbAppointment.AppendLine("     <div class='SummaryMain'>                                        ")
            _sbAppointment.AppendLine("     	<div class='SummaryCount' page_code='DPRE'>" & j & "</div>")
            _sbAppointment.AppendLine("         <div class='SummaryNote' page_code='DPRE'>Ext. Query Replied</div>  ")
            _sbAppointment.AppendLine("     </div>")

            'SUMMARY FOR EQS
            j = dtViewOption.Select("[PreReqStatus]='W'").Count
            ' Submitted external queries (W) complete the six counts read from dtViewOption.
            TotRequestCount = TotRequestCount + j
            _sbAppointment.AppendLine("     <div class='SummaryMain'>                                        ")
            _sbAppointment.AppendLine("     	<div class='SummaryCount' page_code='WPRE'>" & j & "</div>")
            _sbAppointment.AppendLine("         <div class='SummaryNote' page_code='WPRE'>Ext. Query Submitted</div>  ")
            _sbAppointment.AppendLine("     </div>")

            'SUMMARY FOR IQA
            j = dtPreReq.Select("[PreReqStatus]='I'").Count
            ' The internal query counts (I, then E) come back to dtPreReq, the same list as the N
            ' count.
            TotRequestCount = TotRequestCount + j
            _sbAppointment.AppendLine("     <div class='SummaryMain'>                                        ")
            _sbAppointment.AppendLine("     	<div class='SummaryCount' page_code='IPRE'>" & j & "</div>")
            _sbAppointment.AppendLine("         <div class='SummaryNote' page_code='IPRE'>Int. Query Asked</div>  ")
            _sbAppointment.AppendLine("     </div>")
            'SUMMARY FOR IQR
            j = dtPreReq.Select("[PreReqStatus]='E'").Count
            ' E is the last of the three counts read from dtPreReq.
            TotRequestCount = TotRequestCount + j
            _sbAppointment.AppendLine("     <div class='SummaryMain'>                                        ")
            _sbAppointment.AppendLine("     	<div class='SummaryCount' page_code='EPRE'>" & j & "</div>")
            _sbAppointment.AppendLine("         <div class='SummaryNote' page_code='EPRE'>Int. Query Replied</div>  ")
            _sbAppointment.AppendLine("     </div>")


            'TOTAL PRE REQUEST
            j = TotRequestCount
            ' The total gets its own SummaryMain block after the nine status blocks.
            _sbAppointment.AppendLine("     <div class='SummaryMain'>                                        ")
            ' The total is the sum of the nine counts above. A row with any other status is left
            ' out. So is a row whose status is counted only from the other table, such as an 'A'
            ' row in dtPreReq.
            _sbAppointment.AppendLine("     	<div class='SummaryCount' page_code='TPRE'>" & j & "</div>")
            ' The total's note is wrapped in bold with the DocName class, setting it apart from
            ' the status notes.
            _sbAppointment.AppendLine("         <div class='SummaryNote' page_code='TPRE'><b class='DocName'>Total Requests</b></div>  ")
            _sbAppointment.AppendLine("     </div>")

            ' This closes the 392px scrolling box.
            _sbAppointment.AppendLine("     </div>")
            ' This closes DivRightSummary, the last element of the fragment before it is written.
            _sbAppointment.AppendLine(" </div> ")
            ' Writing happens only after the whole fragment is built, so a failure anywhere above
            ' writes nothing at all.
            Response.Write(_sbAppointment.ToString)
        Catch ex As Exception
            ' The log line records the method name, the exception message and the raw request URL,
            ' with the exception object passed alongside.
            _GenFun.AddToLogFile("Method : " & System.Reflection.MethodBase.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub


End Class
