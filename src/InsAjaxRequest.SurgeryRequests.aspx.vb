' Builds the insurance surgery-request dashboard as one HTML fragment and writes it to the
' response of the InsAjaxRequest page. The single routine first settles a date window, either from
' its arguments or from a configured period range. It then normalises the patient number and looks
' up the patient-search menu URL. Next it queries surgery requests twice through InsuranceBLL:
' once with the status prefixed by P for the pending table, and once with the raw status for the
' main list. FilterBy decides which of the two tables is rendered and which INS_STATUS letter
' their rows must carry, while the summary panel at the end always counts statuses from both full
' query results. Output is gathered in a StringBuilder and written only after every step succeeds;
' any exception is logged and nothing is written.
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Text
Imports System.Web.Script.Serialization
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports System.Web.UI
Imports System.Security.Cryptography

Partial Class InsAjaxRequest
    Inherits System.Web.UI.Page

#Region "Methods"


    ''' <summary>
    ''' Every parameter is optional text. Status goes to both queries, with a P prefix for the
    ''' first. TPA, Insurance and Doctor pass through unchanged. fromDate and todate are expected as
    ''' dd/MM/yyyy. FilterBy is either ALL or a two-letter code whose first letter is an INS_STATUS
    ''' value, and ptno is normalised before use. The result is the HTML written to Response, or no
    ''' output at all if any step throws.
    ''' </summary>
    Private Sub INS_PSRequestSUR(Optional ByVal Status As String = "All", Optional ByVal TPA As String = "",
                              Optional ByVal Insurance As String = "",
                              Optional ByVal Doctor As String = "",
                              Optional ByVal fromDate As String = "", Optional ByVal todate As String = "",
                              Optional FilterBy As String = "ALL", Optional ByVal ptno As String = "")
        ' Created before the Try block so the Catch handler can use its log method; it also
        ' supplies the date parsing used for both window ends.
        Dim getGenFun As New GenFunction
        Dim Insbll As New InsuranceBLL
        Dim dtSurgeryReq As New DataTable()
        Dim dtTemp As New DataTable()
        Dim objSettingsBLL As New SettingsBLL()
        Dim HospitalDTO As New HospitalSettingsDto()
        Dim objmenuBLL As New MenuBLL
        Dim objpatientBLL As New PatientBLL
        ' Reused as the running row number for each table and reset before each one; a value of
        ' zero after a loop triggers that table's placeholder row.
        Dim ConsultCount As Integer = 0
        Dim dtmenu As DataTable
        Dim qstr As String = ""
        ' Stays Nothing when the PATIENT_SEARCH menu row is missing. VB concatenation then treats
        ' it as empty, so the view-record links start directly with the Access parameter.
        Dim strMenuUrl As String
        Dim Perioddt As String
        Dim dttable As DataTable
        ' Shared scratch text: first the period range read from settings, later each row's age
        ' markup.
        Dim str As String
        Dim nSubMenuId As String
        Dim moduleCode As String
        Dim mainMenuId As String
        Dim menuUrl As String
        ' Bracketed because CDate is a Visual Basic keyword.
        Dim [cdate] As DateTime

        Try


            ' Loaded once per call; its WebImagePath prefixes every patient photo URL in both
            ' tables.
            HospitalDTO = objSettingsBLL.GetHospitalSettings()
            dtTemp = New DataTable

            ' Collects the whole fragment. Nothing reaches the response until the single write
            ' near the end, so a failure part-way leaves the response untouched by this method.
            Dim htmlSb As New StringBuilder

            Dim FromDateD As DateTime
            Dim toDateD As DateTime

            ' Holds the current row's patient type in proper case; it is set for each row before
            ' the Info cell reads it.
            Dim PType As String = ""
            If fromDate = "" Then

                ' With no from-date argument, the window starts from today and is then pulled back
                ' by the configured period range.
                FromDateD = Date.Today
                ' Only the INC_PERIODRANGE column of the first returned row is used.
                dttable = Insbll.GetInsurancePeriodRange()
                ' Both tests are true exactly when rows exist; with an empty result the start date
                ' stays at today.
                If dttable.Rows.Count > 0 Or dttable.Rows.Count <> 0 Then

                    ' A null range leaves the start at today.
                    If Not IsDBNull(dttable.Rows(0).Item("INC_PERIODRANGE")) Then

                        ' The range is kept as text. The subtraction and AddDays below rely on
                        ' implicit conversion to a number, so a non-numeric value throws and ends
                        ' in the Catch block with no output.
                        str = IIf(IsDBNull(dttable.Rows(0).Item("INC_PERIODRANGE")) = True, "", dttable.Rows(0).Item("INC_PERIODRANGE"))

                        ' Worked example: on the 10th with a range of 30, Perioddt = 10 - 30 =
                        ' -20, so the branch below sets the start to 30 days before now. On the
                        ' 25th with a range of 7, Perioddt = 18, so the start stays at today minus
                        ' 7 days.
                        Perioddt = FromDateD.Day - str
                        ' Date.Today has no time part, so this start lies at midnight. When
                        ' Perioddt is negative, the branch below recomputes the start from Now
                        ' instead.
                        FromDateD = FromDateD.AddDays(-str)

                        If Perioddt < 0 Then
                            ' DateAdd counts back from the current moment, so this intermediate
                            ' value carries the current time of day.
                            [cdate] = DateAdd(DateInterval.Day, -str, Now())

                            ' Turning the value into dd/MM/yyyy text and assigning it back to the
                            ' DateTime by implicit conversion keeps only the calendar date.
                            FromDateD = [cdate].ToString("dd/MM/yyyy")
                        End If

                    End If

                End If

            Else
                ' When ConvertToDate reports False for the supplied from-date, the start falls
                ' back to today and no period range is applied.
                If getGenFun.ConvertToDate(fromDate, FromDateD, "dd/MM/yyyy") = False Then

                    FromDateD = Date.Today
                End If
            End If

            ' A missing to-date ends the window today.
            If todate = "" Then
                toDateD = Date.Today

            Else
                ' An unparseable to-date collapses the window to the start day, whichever way that
                ' start was chosen above.
                If getGenFun.ConvertToDate(todate, toDateD, "dd/MM/yyyy") = False Then
                    toDateD = FromDateD

                End If
            End If

            getGenFun.ConvertToDate(fromDate, FromDateD, "dd/MM/yyyy")
            getGenFun.ConvertToDate(todate, toDateD, "dd/MM/yyyy")

            ' The raw patient number passes through PatientNumberConvert before it is compared or
            ' sent to the queries.
            ptno = objpatientBLL.PatientNumberConvert(ptno)

            ' All-zero results of ten or eight digits, and Nothing, become an empty string, the
            ' same value the parameter defaults to. Or evaluates all three tests; comparing a
            ' Nothing string with a literal does not throw in VB.
            If ptno = "0000000000" Or ptno Is Nothing Or ptno = "00000000" Then
                ptno = ""
            End If

            dtmenu = New DataTable()
            ' Looks up the patient-search menu entry. Only its first row is read, and when none is
            ' found every menu variable below stays Nothing.
            dtmenu = objmenuBLL.GetMenuFromUniqId("PATIENT_SEARCH")
            If dtmenu.Rows.Count > 0 Then
                ' Each column maps DBNull to an empty string, so the URL can still be assembled
                ' with blank parts.
                nSubMenuId = IIf(IsDBNull(dtmenu.Rows(0)("NSUBMENU_ID")) = True, "", dtmenu.Rows(0)("NSUBMENU_ID"))

                moduleCode = IIf(IsDBNull(dtmenu.Rows(0)("CMODULE")) = True, "", dtmenu.Rows(0)("CMODULE"))
                mainMenuId = IIf(IsDBNull(dtmenu.Rows(0)("NMAIN_MENU")) = True, "", dtmenu.Rows(0)("NMAIN_MENU"))
                menuUrl = IIf(IsDBNull(dtmenu.Rows(0)("CMENU_URL")) = True, "", dtmenu.Rows(0)("CMENU_URL"))
                ' The query values come from these columns: Nsubmenuid from NSUBMENU_ID, Submenuid
                ' from NMAIN_MENU, and Module from CMODULE.
                strMenuUrl = menuUrl & "&Nsubmenuid=" & nSubMenuId & "&Submenuid=" & mainMenuId & "&Module=" & moduleCode
            End If

            dtSurgeryReq = Insbll.GetSurgeryRequests("P" & Status, "",
                                             TPA, Insurance, Doctor, FromDateD, toDateD, "", ptno)

            ' Opens the outer dashboard wrapper. It is closed after both optional tables,
            ' whichever of them are rendered.
            htmlSb.AppendLine("<div id='DivDashBoardOP' class='LGShadow' >")

            ' A hidden side tab that carries only its caption text.
            htmlSb.AppendLine("   	<div id='DivRight1' class='Sidetab' style='display:none'   >Summary Information</div>")


            ' The pending table appears for ALL and for the PS, IS and ES codes. A FilterBy value
            ' outside both section lists, such as TS, renders neither table and leaves only the
            ' summary panel.
            If FilterBy = "PS" Or FilterBy = "ALL" Or FilterBy = "IS" Or FilterBy = "ES" Then

                ' Heading with a maximize icon; its id distinguishes it from the main list's icon.
                htmlSb.AppendLine("   <h1>Pending Surgery Request List<img id='btnMaxMinOpPendingList' src='../img/Maximize16.png' class='NewButton' style='width:10px;height:10px;float:right;  margin-top: 5px;margin-right: 3px;' title='Maximize'></h1>")

                htmlSb.AppendLine("   	<div id='DivOutPatListPending'  >")
                ' The header below has 22 cells. Each row writes 22 cells in the same order, with
                ' 5-pixel spacer cells under the &nbsp; headers; the PLink cell sits under the
                ' blank header just before Status.
                htmlSb.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblOpWaiting'>")
                htmlSb.AppendLine("    <thead>")
                htmlSb.AppendLine("      <tr>")
                htmlSb.AppendLine("        <th align='center'>Sl#</th>")
                htmlSb.AppendLine("        <th>Patient ID</th>")
                htmlSb.AppendLine("        <th>Patient Name</th>")
                htmlSb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                htmlSb.AppendLine("        <th>Surgery</th>")
                htmlSb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                htmlSb.AppendLine("        <th>TPA</th>")
                htmlSb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                htmlSb.AppendLine("        <th>Insurance</th>")
                htmlSb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                htmlSb.AppendLine("        <th>Doctor</th>")
                htmlSb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                htmlSb.AppendLine("        <th>Nursing Station</th>")
                htmlSb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                htmlSb.AppendLine("        <th>Surgery Date </th>")
                htmlSb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                htmlSb.AppendLine("        <th>Booked Date</th>")
                htmlSb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                htmlSb.AppendLine("        <th>Status</th>")
                htmlSb.AppendLine("        <th>Info</th>")
                htmlSb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                htmlSb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                htmlSb.AppendLine("      </tr>")
                htmlSb.AppendLine("     </thead>")
                htmlSb.AppendLine("     <tbody >")
                ' Reset so that row numbers in this table start at 1.
                ConsultCount = 0

                For Each rRow As DataRow In IIf(FilterBy = "ALL", dtSurgeryReq.Rows, dtSurgeryReq.Select("INS_STATUS='" & FilterBy.Substring(0, 1) & "'"))
                    ConsultCount = ConsultCount + 1
                    htmlSb.AppendLine("<tr>")
                    ' Serial number shown to the user, counted after filtering rather than taken
                    ' from the row's position in the query result.
                    htmlSb.AppendLine("<td>" & ConsultCount & "</td>")
                    ' The patient number is HTML-encoded here and in every data attribute below.
                    htmlSb.AppendLine("<td>" & HttpUtility.HtmlEncode(rRow("PatientNo")) & "</td>")
                    htmlSb.AppendLine("<td style='font-weight:bold;vertical-align:middle;text-overflow: ellipsis;max-width: 100px;' class='PInfoTd' valign='middle'>")
                    ' Rows without a photo get the placeholder image. Otherwise the file name from
                    ' PATIENTPHOTO is appended to the hospital web image path under PatientPhoto;
                    ' only the file name is encoded, not the configured path.
                    If IsDBNull(rRow("PATIENTPHOTO")) Then

                        htmlSb.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                    Else
                        htmlSb.AppendLine("<img src='" & HospitalDTO.WebImagePath & "/PatientPhoto/" & HttpUtility.HtmlEncode(rRow("PATIENTPHOTO")) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")

                    End If
                    ' Periods are removed from the salutation and one is added back before the
                    ' name, so a SalDesc of Mr or Mr. with the name John both give Mr. John. A
                    ' null salutation leaves a leading '. ' before the name.
                    htmlSb.AppendLine(HttpUtility.HtmlEncode(rRow("SalDesc").ToString.Replace(".", "") & ". " & rRow("PatientName")))

                    ' Proper case turns a stored VI into Vi and VV into Vv, the two values the
                    ' Info cell tests. Any other value, for example VIP becoming Vip, shows no
                    ' badge.
                    PType = IIf(IsDBNull(rRow("PType")) = True, "", StrConv(rRow("PType").ToString, VbStrConv.ProperCase))

                    htmlSb.AppendLine("</td>")
                    ' Spacer cell under the blank header that follows Patient Name.
                    htmlSb.AppendLine("<td style='width:5px'></td>")

                    str = ""
                    If Not IsDBNull(rRow("YearAge")) Then
                        If rRow("YearAge") > 0 Then
                            str = "<span style='color:orangered;'>" & rRow("YearAge") & "</span>" & "Y "

                        End If

                    End If

                    If Not IsDBNull(rRow("MonthAge")) Then
                        If rRow("MonthAge") > 0 Then
                            str = str & "<span style='color:orangered;'>" & rRow("MonthAge") & "</span>" & "M "

                        End If

                    End If

                    If Not IsDBNull(rRow("DayAge")) Then
                        If rRow("DayAge") > 0 Then
                            str = str & "<span style='color:orangered;'>" & rRow("DayAge") & "</span>" & "D"

                        End If

                    End If


                    ' Surgery names longer than 20 characters show their first 20 plus an
                    ' ellipsis, with the full name as the tooltip; a 26-character name shows 20
                    ' characters and '...'. A null name still writes a cell, so the columns stay
                    ' aligned.
                    If Not IsDBNull(rRow("SRC_DESC")) Then

                        Dim SrcName As String = StrConv(rRow("SRC_DESC"), VbStrConv.ProperCase)
                        If SrcName.Length > 20 Then
                            htmlSb.AppendLine("<td title='" & HttpUtility.HtmlEncode(StrConv(rRow("SRC_DESC"), VbStrConv.ProperCase)) & "'>" & HttpUtility.HtmlEncode(SrcName.Substring(0, 20)) & "...</td>")
                        Else

                            htmlSb.AppendLine("<td>" & HttpUtility.HtmlEncode(SrcName) & "</td>")
                        End If

                    Else
                        htmlSb.AppendLine("<td style='width:5px'></td>")
                    End If

                    htmlSb.AppendLine("<td style='width:5px'></td>")
                    ' A null TPA still writes a narrow cell, so the row keeps its 22 cells.
                    If Not IsDBNull(rRow("TPA_NAME")) Then
                        Dim tpaName As String = StrConv(rRow("TPA_NAME"), VbStrConv.ProperCase)
                        ' TPA names are cut at 5 characters: a 9-character name shows its first 5
                        ' and an ellipsis, with the full name as the tooltip. Names of 5 or fewer
                        ' characters are shown whole.
                        If tpaName.Length > 5 Then
                            htmlSb.AppendLine("<td title='" & HttpUtility.HtmlEncode(StrConv(rRow("TPA_NAME"), VbStrConv.ProperCase)) & "'>" & HttpUtility.HtmlEncode(tpaName.Substring(0, 5)) & "...</td>")
                        Else


                            htmlSb.AppendLine("<td>" & HttpUtility.HtmlEncode(tpaName) & "</td>")
                        End If
                    Else

                        htmlSb.AppendLine("<td style='width:5px'></td>")
                    End If

                    htmlSb.AppendLine("<td style='width:5px'></td>")
                    If Not IsDBNull(rRow("INC_DESC")) Then
                        Dim insuranceName As String = StrConv(rRow("INC_DESC"), VbStrConv.ProperCase)
                        ' Insurance names are cut at 8 characters, with the full proper-cased name
                        ' in the title. Only the truncated cell carries the ellipsis style and the
                        ' 100-pixel maximum width.
                        If insuranceName.Length > 8 Then
                            htmlSb.AppendLine("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;' title='" & HttpUtility.HtmlEncode(StrConv(rRow("INC_DESC"), VbStrConv.ProperCase)) & "'>" & HttpUtility.HtmlEncode(insuranceName.Substring(0, 8)) & "...</td>")

                        Else


                            htmlSb.AppendLine("<td>" & HttpUtility.HtmlEncode(insuranceName) & "</td>")
                        End If
                    Else


                        htmlSb.AppendLine("<td style='width:5px'></td>")
                    End If

                    htmlSb.AppendLine("<td style='width:5px'></td>")

                    ' Doctor and nursing station are shown whole in proper case; null values still
                    ' emit a spacer-width cell to keep the cell count.
                    If Not IsDBNull(rRow("DOC_NAME")) Then
                        htmlSb.AppendLine("<td>" & HttpUtility.HtmlEncode(StrConv(rRow("DOC_NAME"), VbStrConv.ProperCase)) & "</td>")
                    Else
                        htmlSb.AppendLine("<td style='width:5px'></td>")
                    End If

                    htmlSb.AppendLine("<td style='width:5px'></td>")
                    If Not IsDBNull(rRow("NSC_DESC")) Then
                        htmlSb.AppendLine("<td>" & HttpUtility.HtmlEncode(StrConv(rRow("NSC_DESC"), VbStrConv.ProperCase)) & "</td>")
                    Else
                        htmlSb.AppendLine("<td style='width:5px'></td>")
                    End If

                    htmlSb.AppendLine("<td style='width:5px'></td>")
                    ' The Surgery Date cell is opened here but closed by one of the three branches
                    ' below. Any change must keep exactly one closing tag on every path.
                    If Not IsDBNull(rRow("TBD_DATE")) Then
                        htmlSb.AppendLine("<td>" & HttpUtility.HtmlEncode(StrConv(rRow("TBD_DATE"), VbStrConv.ProperCase)))
                    Else


                        htmlSb.AppendLine("<td>")
                    End If

                    If Not IsDBNull(rRow("reqtype")) Then
                        ' A request type of S adds a rounded badge inside the date cell, and
                        ' proper case leaves the single letter unchanged. Any other or null type
                        ' just closes the cell.
                        If rRow("reqtype") = "S" Then

                            htmlSb.AppendLine("<span style='background: hsla(277, 97%, 65%, 0.59);font-weight: bold;border-radius: 10px;'>&nbsp;" & StrConv(rRow("reqtype"), VbStrConv.ProperCase) & "&nbsp;</span></td>")

                        Else
                            htmlSb.AppendLine("</td>")

                        End If
                    Else
                        htmlSb.AppendLine("</td>")
                    End If

                    htmlSb.AppendLine("<td style='width:5px'></td>")
                    ' Booked date cell; a null value writes an empty spacer-width cell.
                    If Not IsDBNull(rRow("BKD_DATE")) Then
                        htmlSb.AppendLine("<td>" & HttpUtility.HtmlEncode(StrConv(rRow("BKD_DATE"), VbStrConv.ProperCase)) & "</td>")
                    Else
                        htmlSb.AppendLine("<td style='width:5px'></td>")
                    End If

                    ' Builds the attributes for the PLink cell: patient number, TB_SLNO, status,
                    ' and the request type. Each value is HTML-encoded because it lands inside a
                    ' single-quoted attribute.
                    qstr = ""
                    qstr = "data-ptno='" & HttpUtility.HtmlEncode(rRow("PatientNo")) & "' "
                    qstr = qstr & "data-Slno='" & HttpUtility.HtmlEncode(rRow("TB_SLNO")) & "' "
                    qstr = qstr & "data-screen='" & HttpUtility.HtmlEncode(rRow("INS_STATUS")) & "' "
                    ' Surgery-Reqtype is omitted entirely, rather than written empty, when reqtype
                    ' is null.
                    If Not IsDBNull(rRow("reqtype")) Then
                        qstr = qstr & "Surgery-Reqtype='" & HttpUtility.HtmlEncode(rRow("reqtype")) & "' "
                    End If


                    ' This empty cell carries the row's identifiers as attributes and sits under
                    ' the blank header before Status.
                    htmlSb.AppendLine("<td class='PLink' " & qstr & " style='width:5px'></td>")

                    If rRow("INS_STATUS") = "P" Then
                        htmlSb.AppendLine("<td><div class='Completed RowLegend'>Pending</div></td>")
                    ElseIf rRow("INS_STATUS") = "S" Then
                        htmlSb.AppendLine("<td><div class='Consulted RowLegend'>Sent</div></td>")
                    ElseIf rRow("INS_STATUS") = "A" Then
                        htmlSb.AppendLine("<td><div class='Arrived RowLegend'>Approved</div></td>")
                    ElseIf rRow("INS_STATUS") = "R" Then
                        htmlSb.AppendLine("<td><div class='Pre-Consult RowLegend'>Rejected</div></td>")
                    ElseIf rRow("INS_STATUS") = "Q" Then
                        htmlSb.AppendLine("<td><div title='Ext. Query Asked' class='Pre-Consult RowLegend'>Ext. Query Asked</div></td>")
                    ElseIf rRow("INS_STATUS") = "D" Then
                        htmlSb.AppendLine("<td><div title='Ext. Query Replied' class='Pre-Consult RowLegend'>Ext. Query Replied</div></td>")
                    ElseIf rRow("INS_STATUS") = "I" Then
                        htmlSb.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: #BEF781 !important' title='Internal Query Asked'>Int. Query Asked</div></td>")
                    ElseIf rRow("INS_STATUS") = "E" Then
                        htmlSb.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: rgba(88, 77, 252, 0.39) !important' title='Internal Query Replied'>Int. Query Replied</div></td>")
                    End If

                    ' Info cell. It shows an optional VIP or VVIP icon, then two non-breaking
                    ' spaces for P, S, A and R, or a small badge showing IQC_QUERYASKTO for the
                    ' query statuses.
                    htmlSb.AppendLine("<td>")
                    If PType = "Vi" Then

                        htmlSb.AppendLine(" <img src='../Img/vip.png' title='' style=' '>")

                    ElseIf PType = "Vv" Then
                        htmlSb.AppendLine(" <img src='../Img/vvip.png' title='' style=' '>")

                    End If

                    ' P, S, A and R carry no query target, so they get only spacing after the
                    ' icon.
                    If rRow("INS_STATUS") = "P" Then

                        htmlSb.AppendLine("&nbsp;&nbsp;")

                    ElseIf rRow("INS_STATUS") = "S" Then

                        htmlSb.AppendLine("&nbsp;&nbsp;")
                    ElseIf rRow("INS_STATUS") = "A" Then

                        htmlSb.AppendLine("&nbsp;&nbsp;")
                    ElseIf rRow("INS_STATUS") = "R" Then

                        htmlSb.AppendLine("&nbsp;&nbsp;")
                    ElseIf rRow("INS_STATUS") = "Q" Then


                        ' IIf turns a null IQC_QUERYASKTO into an empty string, which matches none
                        ' of I, N or D, so no badge is written. The badge colour follows the
                        ' value: aliceblue for I, cornsilk for N and #FFE87C for D. The tooltip
                        ' follows the status: Asked To for Q and Replied From for D.
                        If IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")) = "I" Then

                            htmlSb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: aliceblue !important;width: 8px' title='External Query Asked To'>" & StrConv(IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")), VbStrConv.ProperCase) & "</div>")

                        ElseIf IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")) = "N" Then


                            htmlSb.AppendLine("<div class='Completed Legend1 LGShadow' style='background:cornsilk  !important;width: 8px' title='External Query Asked To'>" & StrConv(IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")), VbStrConv.ProperCase) & "</div>")

                        ElseIf IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")) = "D" Then
                            htmlSb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: #FFE87C !important;width: 8px' title='External Query Asked To'>" & StrConv(IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")), VbStrConv.ProperCase) & "</div>")
                        End If

                    ElseIf rRow("INS_STATUS") = "D" Then
                        If IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")) = "I" Then
                            htmlSb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: aliceblue !important;width: 8px' title='External Query Replied From'>" & StrConv(IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")), VbStrConv.ProperCase) & "</div>")

                        ElseIf IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")) = "N" Then

                            htmlSb.AppendLine("<div class='Completed Legend1 LGShadow' style='background:cornsilk  !important;width: 8px' title='External Query Replied From'>" & StrConv(IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")), VbStrConv.ProperCase) & "</div>")

                        ElseIf IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")) = "D" Then

                            htmlSb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: #FFE87C !important;width: 8px' title='External Query Replied From'>" & StrConv(IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")), VbStrConv.ProperCase) & "</div>")

                        End If
                    ElseIf rRow("INS_STATUS") = "I" Then

                        If IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")) = "I" Then
                            htmlSb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: aliceblue !important;width: 8px' title='Internal Query Asked To'>" & StrConv(IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")), VbStrConv.ProperCase) & "</div>")

                        ElseIf IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")) = "N" Then
                            htmlSb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: cornsilk !important;width: 8px' title='Internal Query Asked To'>" & StrConv(IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")), VbStrConv.ProperCase) & "</div>")

                        ElseIf IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")) = "D" Then
                            htmlSb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: #FFE87C !important;width: 8px' title='Internal Query Asked To'>" & StrConv(IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")), VbStrConv.ProperCase) & "</div>")

                        End If
                    ElseIf rRow("INS_STATUS") = "E" Then

                        If IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")) = "I" Then
                            htmlSb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: aliceblue !important;width: 8px' title='Internal Query Replied From'>" & StrConv(IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")), VbStrConv.ProperCase) & "</div>")

                        ElseIf IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")) = "N" Then
                            htmlSb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: cornsilk !important;width: 8px' title='Internal Query Replied From'>" & StrConv(IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")), VbStrConv.ProperCase) & "</div>")

                        ElseIf IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")) = "D" Then
                            htmlSb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: #FFE87C !important;width: 8px' title='Internal Query Replied From'>" & StrConv(IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")), VbStrConv.ProperCase) & "</div>")

                        End If
                    End If


                    htmlSb.AppendLine("</td>")

                    ' The view link's data-url is the patient-search menu URL plus Access=S,
                    ' SearchBy=patient id and the patient number as SearchValue; for patient 123
                    ' it ends in &SearchValue=123. The whole URL is HTML-encoded, so each &
                    ' appears as &amp; in the markup and the browser decodes it back.
                    htmlSb.AppendLine("<td style='width:5px'><img title='View Patient Record' src='../img/view.png' style='width:20px;' id='img_PatientRecord' data-url='" & HttpUtility.HtmlEncode(strMenuUrl & "&Access=S&SearchBy=patient id&SearchValue=" & rRow("PatientNo")) & "'/></td>")


                    ' Getweblink is queried for every row, and its first cell must be non-null or
                    ' the exception below aborts the whole response. An empty result fails on
                    ' Rows(0) the same way. Both cases are caught by the outer handler, so nothing
                    ' is written.
                    Dim dwebdt As DataTable = Insbll.Getweblink()

                    If IsDBNull(dwebdt.Rows(0).Item(0)) = True Then
                        Throw New Exception("Field HOC_WEB_IMAGEPATH in hospital table is empty")

                    End If

                    ' Attachment cell: the claim-form icon appears when sfilepath is not null, and
                    ' the approved-files icon when apprfilepath is not null. Both, one or neither
                    ' may show. IIf evaluates both literal branches, which has no side effects
                    ' here.
                    htmlSb.AppendLine("<td style='width:5px'>" & IIf(IsDBNull(rRow("sfilepath")) = True, "", "<img title='Claim Form Attached' src='../img/Attach.png' style='width:16px;' id='img_PatientAttach' />") & "" & IIf(IsDBNull(rRow("apprfilepath")) = True, "", "  <img title='Approved Files' src='../img/attach_grey.png' style='width:16px;' id='img_PatientAttachement' />") & "</td>")


                    htmlSb.AppendLine("</tr>")
                Next
                ' When filtering left no rows, a single spanning message row keeps the table from
                ' appearing blank.
                If ConsultCount = 0 Then
                    htmlSb.AppendLine("<tr>")
                    htmlSb.AppendLine("<td colspan='24' style='text-align:center'>No Pending Surgery Requests !</td>")
                    htmlSb.AppendLine("</tr>")
                End If
                ' Closes this table and its DivOutPatListPending wrapper inside the same
                ' conditional block that opened them.
                htmlSb.AppendLine("        </tbody></table>")
                htmlSb.AppendLine("    </div>")

            End If







            ' Second query, feeding the main list and the S, A, R, Q, D and W summary counts.
            ' Unlike the first query, it receives Status unchanged, with the same filters and date
            ' window.
            dtTemp = Insbll.GetSurgeryRequests(Status, "",
                                             TPA, Insurance, Doctor, FromDateD, toDateD, "", ptno)

            ' The main list appears for ALL and for SS, AS, RS, QS, DS and WS; PS, IS and ES show
            ' only the pending table.
            If FilterBy = "ALL" Or FilterBy = "SS" Or FilterBy = "AS" Or FilterBy = "RS" Or FilterBy = "QS" Or FilterBy = "DS" Or FilterBy = "WS" Then

                htmlSb.AppendLine("   <h1>Surgery List<img id='btnMaxMinOpCompletedList' src='../img/Maximize16.png' class='NewButton' style='width:10px;height:10px;float:right;  margin-top: 7px;margin-right: 3px;' title='Maximize'> </h1>")

                htmlSb.AppendLine("   	<div id='DivOutPatListCompleted'  >")
                ' This header has 20 cells: it drops TPA and Insurance and adds Age/Gender. Each
                ' row below writes 20 cells in matching order.
                htmlSb.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblFBCompleted'>")
                htmlSb.AppendLine("    <thead>")
                htmlSb.AppendLine("      <tr>")
                htmlSb.AppendLine("        <th align='center'>Sl#</th>")
                htmlSb.AppendLine("        <th>Patient ID</th>")
                htmlSb.AppendLine("        <th>Patient Name</th>")
                htmlSb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                htmlSb.AppendLine("        <th>Age/Gender</th>")
                htmlSb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                htmlSb.AppendLine("        <th>Surgery</th>")
                htmlSb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                htmlSb.AppendLine("        <th>Doctor</th>")
                htmlSb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                htmlSb.AppendLine("        <th>Nursing Station</th>")
                htmlSb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                htmlSb.AppendLine("        <th>Surgery Date </th>")
                htmlSb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                htmlSb.AppendLine("        <th>Booked Date</th>")
                htmlSb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                htmlSb.AppendLine("        <th>Status</th>")
                htmlSb.AppendLine("        <th>Info</th>")
                htmlSb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                htmlSb.AppendLine("        <th>&nbsp;&nbsp;</th>")
                htmlSb.AppendLine("      </tr>")
                htmlSb.AppendLine("     </thead>")
                htmlSb.AppendLine("     <tbody >")
                ' Row numbering restarts at 1 for the main list.
                ConsultCount = 0

                ' Same filter rule, applied to the second query: SS keeps S, AS keeps A, RS keeps
                ' R, QS keeps Q, DS keeps D and WS keeps W.
                For Each rRow As DataRow In IIf(FilterBy = "ALL", dtTemp.Rows, dtTemp.Select("INS_STATUS='" & FilterBy.Substring(0, 1) & "'"))
                    ConsultCount = ConsultCount + 1
                    htmlSb.AppendLine("<tr>")
                    htmlSb.AppendLine("<td>" & ConsultCount & "</td>")
                    htmlSb.AppendLine("<td>" & HttpUtility.HtmlEncode(rRow("PatientNo")) & "</td>")
                    htmlSb.AppendLine("<td style='font-weight:bold;vertical-align:middle;text-overflow: ellipsis;max-width: 100px;' class='PInfoTd' valign='middle'>")
                    If IsDBNull(rRow("PATIENTPHOTO")) Then

                        htmlSb.AppendLine("<img src='../img/nophoto.png' style='width:20px;' id='imgPatient'/>")
                    Else
                        htmlSb.AppendLine("<img src='" & HospitalDTO.WebImagePath & "/PatientPhoto/" & HttpUtility.HtmlEncode(rRow("PATIENTPHOTO")) & "' style='width:20px;vertical-align: bottom;' id='imgPatient'/>")

                    End If
                    htmlSb.AppendLine(HttpUtility.HtmlEncode(rRow("SalDesc").ToString.Replace(".", "") & ". " & rRow("PatientName")))

                    PType = IIf(IsDBNull(rRow("PType")) = True, "", StrConv(rRow("PType").ToString, VbStrConv.ProperCase))

                    htmlSb.AppendLine("</td>")



                    htmlSb.AppendLine("<td style='width:5px'></td>")
                    ' Age text: years, months and days are each included only when non-null and
                    ' above zero, in that order. For 34 years, 2 months and 0 days the text is 34Y
                    ' 2M, with each number in an orange-red span. A patient with all three zero or
                    ' null gets empty age text.
                    str = ""
                    If Not IsDBNull(rRow("YearAge")) Then
                        If rRow("YearAge") > 0 Then
                            str = "<span style='color:orangered;'>" & rRow("YearAge") & "</span>" & "Y "

                        End If

                    End If

                    If Not IsDBNull(rRow("MonthAge")) Then
                        If rRow("MonthAge") > 0 Then
                            str = str & "<span style='color:orangered;'>" & rRow("MonthAge") & "</span>" & "M "

                        End If

                    End If

                    If Not IsDBNull(rRow("DayAge")) Then
                        If rRow("DayAge") > 0 Then
                            str = str & "<span style='color:orangered;'>" & rRow("DayAge") & "</span>" & "D"

                        End If

                    End If


                    ' Joins the age text and the result of GetGender for Sex with ' / '. The age
                    ' part is not encoded here because it contains the span tags built above.
                    htmlSb.AppendLine("<td>" & str & " / " & GetGender(rRow("Sex")) & "</td>")

                    htmlSb.AppendLine("<td style='width:5px'></td>")

                    If Not IsDBNull(rRow("SRC_DESC")) Then

                        Dim SrcName As String = StrConv(rRow("SRC_DESC"), VbStrConv.ProperCase)
                        ' Here the limit is 22 characters and no ellipsis is added. The full
                        ' proper-cased name is the tooltip whether or not it is cut.
                        If SrcName.Length > 22 Then
                            htmlSb.AppendLine("<td title='" & HttpUtility.HtmlEncode(StrConv(rRow("SRC_DESC"), VbStrConv.ProperCase)) & "'>" & HttpUtility.HtmlEncode(SrcName.Substring(0, 22)) & "</td>")
                        Else

                            htmlSb.AppendLine("<td title='" & HttpUtility.HtmlEncode(StrConv(rRow("SRC_DESC"), VbStrConv.ProperCase)) & "'>" & HttpUtility.HtmlEncode(StrConv(rRow("SRC_DESC"), VbStrConv.ProperCase)) & "</td>")
                        End If


                    Else
                        htmlSb.AppendLine("<td></td>")
                    End If

                    htmlSb.AppendLine("<td style='width:5px'></td>")
                    If Not IsDBNull(rRow("DOC_NAME")) Then
                        htmlSb.AppendLine("<td>" & HttpUtility.HtmlEncode(StrConv(rRow("DOC_NAME"), VbStrConv.ProperCase)) & "</td>")
                    Else
                        htmlSb.AppendLine("<td  style='width:5px'></td>")
                    End If

                    htmlSb.AppendLine("<td style='width:5px'></td>")
                    If Not IsDBNull(rRow("NSC_DESC")) Then
                        htmlSb.AppendLine("<td>" & HttpUtility.HtmlEncode(StrConv(rRow("NSC_DESC"), VbStrConv.ProperCase)) & "</td>")
                    Else
                        htmlSb.AppendLine("<td  style='width:5px'></td>")
                    End If

                    htmlSb.AppendLine("<td style='width:5px'></td>")
                    If Not IsDBNull(rRow("TBD_DATE")) Then
                        ' As in the pending table, this cell is opened here and closed by the
                        ' request-type branch below.
                        htmlSb.AppendLine("<td>" & HttpUtility.HtmlEncode(StrConv(rRow("TBD_DATE"), VbStrConv.ProperCase)))
                    Else


                        htmlSb.AppendLine("<td>")
                    End If

                    If Not IsDBNull(rRow("reqtype")) Then
                        If rRow("reqtype") = "S" Then

                            htmlSb.AppendLine("<span style='background: hsla(277, 97%, 65%, 0.59);font-weight: bold;border-radius: 10px;'>&nbsp;" & StrConv(rRow("reqtype"), VbStrConv.ProperCase) & "&nbsp;</span></td>")

                        Else
                            htmlSb.AppendLine("</td>")

                        End If

                    Else
                        htmlSb.AppendLine("</td>")
                    End If

                    htmlSb.AppendLine("<td style='width:5px'></td>")
                    If Not IsDBNull(rRow("BKD_DATE")) Then
                        htmlSb.AppendLine("<td>" & HttpUtility.HtmlEncode(StrConv(rRow("BKD_DATE"), VbStrConv.ProperCase)) & "</td>")
                    Else
                        htmlSb.AppendLine("<td  style='width:5px'></td>")
                    End If

                    ' Same attribute set as the pending table's PLink cell.
                    qstr = ""
                    qstr = "data-ptno='" & HttpUtility.HtmlEncode(rRow("PatientNo")) & "' "
                    qstr = qstr & "data-Slno='" & HttpUtility.HtmlEncode(rRow("TB_SLNO")) & "' "
                    qstr = qstr & "data-screen='" & HttpUtility.HtmlEncode(rRow("INS_STATUS")) & "' "
                    If Not IsDBNull(rRow("reqtype")) Then
                        qstr = qstr & "Surgery-Reqtype='" & HttpUtility.HtmlEncode(rRow("reqtype")) & "' "
                    End If


                    htmlSb.AppendLine("<td class='PLink' " & qstr & " style='width:5px'></td>")


                    ' The main list adds W (Ext. Query Submitted) and gives Q and D their own
                    ' coral and aquamarine backgrounds in place of the pending table's Pre-Consult
                    ' style. Statuses outside these nine write no cell.
                    If rRow("INS_STATUS") = "P" Then
                        htmlSb.AppendLine("<td><div class='Completed RowLegend'>Pending</div></td>")
                    ElseIf rRow("INS_STATUS") = "S" Then
                        htmlSb.AppendLine("<td><div class='Consulted RowLegend'>Sent</div></td>")
                    ElseIf rRow("INS_STATUS") = "A" Then
                        htmlSb.AppendLine("<td><div class='Arrived RowLegend'>Approved</div></td>")
                    ElseIf rRow("INS_STATUS") = "R" Then
                        htmlSb.AppendLine("<td><div class='Pre-Consult RowLegend'>Rejected</div></td>")
                    ElseIf rRow("INS_STATUS") = "Q" Then
                        htmlSb.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: coral !important' title='External Query Asked'>Ext. Query Asked</div></td>")
                    ElseIf rRow("INS_STATUS") = "D" Then
                        htmlSb.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: aquamarine !important' title='External Query Replied'>Ext. Query Replied</div></td>")
                    ElseIf rRow("INS_STATUS") = "I" Then
                        htmlSb.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: #BEF781 !important' title='Internal Query Asked'>Int. Query Asked</div></td>")
                    ElseIf rRow("INS_STATUS") = "E" Then
                        htmlSb.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: rgba(88, 77, 252, 0.39) !important' title='Internal Query Replied'>Int. Query Replied</div></td>")
                    ElseIf rRow("INS_STATUS") = "W" Then
                        htmlSb.AppendLine("<td><div class='Completed Legend1 LGShadow' style='background: #CCC !important' title='External Query Submitted'>Ext. Query Submitted</div></td>")
                    End If


                    htmlSb.AppendLine("<td>")
                    If PType = "Vi" Then

                        htmlSb.AppendLine(" <img src='../Img/vip.png' title='' style=' '>")

                    ElseIf PType = "Vv" Then
                        htmlSb.AppendLine(" <img src='../Img/vvip.png' title='' style=' '>")

                    End If

                    ' Info cell follows the same rules as in the pending table. W, like any
                    ' unlisted status, gets only the optional VIP icon.
                    If rRow("INS_STATUS") = "P" Then

                        htmlSb.AppendLine("&nbsp;&nbsp;")

                    ElseIf rRow("INS_STATUS") = "S" Then

                        htmlSb.AppendLine("&nbsp;&nbsp;")
                    ElseIf rRow("INS_STATUS") = "A" Then

                        htmlSb.AppendLine("&nbsp;&nbsp;")
                    ElseIf rRow("INS_STATUS") = "R" Then

                        htmlSb.AppendLine("&nbsp;&nbsp;")
                    ElseIf rRow("INS_STATUS") = "Q" Then


                        If IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")) = "I" Then

                            htmlSb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: aliceblue !important;width: 8px' title='External Query Asked To'>" & StrConv(IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")), VbStrConv.ProperCase) & "</div>")

                        ElseIf IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")) = "N" Then


                            htmlSb.AppendLine("<div class='Completed Legend1 LGShadow' style='background:cornsilk  !important;width: 8px' title='External Query Asked To'>" & StrConv(IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")), VbStrConv.ProperCase) & "</div>")

                        ElseIf IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")) = "D" Then
                            htmlSb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: #FFE87C !important;width: 8px' title='External Query Asked To'>" & StrConv(IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")), VbStrConv.ProperCase) & "</div>")
                        End If

                    ElseIf rRow("INS_STATUS") = "D" Then
                        If IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")) = "I" Then
                            htmlSb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: aliceblue !important;width: 8px' title='External Query Replied From'>" & StrConv(IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")), VbStrConv.ProperCase) & "</div>")

                        ElseIf IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")) = "N" Then

                            htmlSb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: cornsilk !important;width: 8px' title='External Query Replied From'>" & StrConv(IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")), VbStrConv.ProperCase) & "</div>")

                        ElseIf IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")) = "D" Then

                            htmlSb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: #FFE87C !important;width: 8px' title='External Query Replied From'>" & StrConv(IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")), VbStrConv.ProperCase) & "</div>")

                        End If
                    ElseIf rRow("INS_STATUS") = "I" Then

                        If IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")) = "I" Then
                            htmlSb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: aliceblue !important;width: 8px' title='Internal Query Asked To'>" & StrConv(IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")), VbStrConv.ProperCase) & "</div>")

                        ElseIf IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")) = "N" Then
                            htmlSb.AppendLine("<div class='Completed Legend1 LGShadow' style='background:cornsilk  !important;width: 8px' title='Internal Query Asked To'>" & StrConv(IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")), VbStrConv.ProperCase) & "</div>")

                        ElseIf IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")) = "D" Then
                            htmlSb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: #FFE87C !important;width: 8px' title='Internal Query Asked To'>" & StrConv(IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")), VbStrConv.ProperCase) & "</div>")

                        End If
                    ElseIf rRow("INS_STATUS") = "E" Then

                        If IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")) = "I" Then
                            htmlSb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: aliceblue !important;width: 8px' title='Internal Query Replied From'>" & StrConv(IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")), VbStrConv.ProperCase) & "</div>")

                        ElseIf IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")) = "N" Then
                            htmlSb.AppendLine("<div class='Completed Legend1 LGShadow' style='background:cornsilk  !important;width: 8px' title='Internal Query Replied From'>" & StrConv(IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")), VbStrConv.ProperCase) & "</div>")

                        ElseIf IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")) = "D" Then
                            htmlSb.AppendLine("<div class='Completed Legend1 LGShadow' style='background: #FFE87C !important;width: 8px' title='Internal Query Replied From'>" & StrConv(IIf(IsDBNull(rRow("IQC_QUERYASKTO")) = True, "", rRow("IQC_QUERYASKTO")), VbStrConv.ProperCase) & "</div>")

                        End If
                    End If

                    htmlSb.AppendLine("</td>")

                    ' Same view link as the pending table, under a different image id.
                    htmlSb.AppendLine("<td style='width:5px'><img title='View Patient Record' src='../img/view.png' style='width:20px;' id='img_SentPatientRecord' data-url='" & HttpUtility.HtmlEncode(strMenuUrl & "&Access=S&SearchBy=patient id&SearchValue=" & rRow("PatientNo")) & "'/></td>")


                    ' The same Getweblink check runs per row here, aborting the whole output when
                    ' its first cell is null.
                    Dim dwebdt As DataTable = Insbll.Getweblink()

                    If IsDBNull(dwebdt.Rows(0).Item(0)) = True Then
                        Throw New Exception("Field HOC_WEB_IMAGEPATH in hospital table is empty")

                    End If

                    ' Attachment icons as in the pending table; the claim-form icon uses a
                    ' separate id here.
                    htmlSb.AppendLine("<td style='width:5px'>" & IIf(IsDBNull(rRow("sfilepath")) = True, "", "<img title='Claim Form Attached' src='../img/Attach.png' style='width:16px;' id='img_SentPatientAttachement' />") & "" & IIf(IsDBNull(rRow("apprfilepath")) = True, "", "  <img title='Approved Files' src='../img/attach_grey.png' style='width:16px;' id='img_PatientAttachement' />") & "</td>")


                    htmlSb.AppendLine("</tr>")
                Next
                ' Placeholder row with its own message when this list is empty after filtering.
                If ConsultCount = 0 Then
                    htmlSb.AppendLine("<tr>")
                    htmlSb.AppendLine("<td colspan='22' style='text-align:center'>No  Surgery Requests !</td>")
                    htmlSb.AppendLine("</tr>")
                End If

                ' These tags close the main list's table and wrapper; the pending section closes
                ' its own table inside its block.
                htmlSb.AppendLine("        </tbody></table>")
                htmlSb.AppendLine("    </div>")
            End If


            ' Closes DivDashBoardOP, whether zero, one or both tables were rendered.
            htmlSb.AppendLine(" </div>")

            Dim totalcount As Integer = 0
            Dim cntResult As Integer

            ' Summary panel, always rendered regardless of FilterBy. Each count is taken from the
            ' full query results, not from the filtered rows shown above.
            htmlSb.AppendLine("         <div id='DivRightSummary' class='LGShadow Clsdisplay' >                  ")

            htmlSb.AppendLine("         <div id='DivSummaryCap'><img id='imgSummExpand' src='../img/Hide.png' alt='' style='top: 200px;position: absolute;left: -3px;'/></div>                  ")


            htmlSb.AppendLine(" 	<h1 style='margin-top: 0px;'>Summary Information</h1>             ")


            ' The counts sit in a fixed 392-pixel-high container that scrolls when its content
            ' overflows.
            htmlSb.AppendLine("      <!-- Summary Values and Notes -->   <div style='height: 392px;overflow: auto;'>                              ")

            'Pending

            htmlSb.AppendLine("     <div class='SummaryMain'>                                        ")

            cntResult = dtSurgeryReq.Select("[INS_STATUS]='P'").Count()
            totalcount = totalcount + cntResult
            htmlSb.AppendLine("     	<div class='SummaryCount' page_code='PS'>" & cntResult & "</div>")

            htmlSb.AppendLine("         <div class='SummaryNote' page_code='PS'>Pending Surgery Requests</div>          ")
            htmlSb.AppendLine("     </div>")

            ' Select returns a DataRow array, and Count gives its length.
            cntResult = dtTemp.Select("[INS_STATUS]='S'").Count()
            totalcount = totalcount + cntResult
            htmlSb.AppendLine("     <div class='SummaryMain'>                                        ")
            htmlSb.AppendLine("     	<div class='SummaryCount' page_code='SS'>" & cntResult & "</div>")
            htmlSb.AppendLine("         <div class='SummaryNote' page_code='SS'>Sent Surgery Requests</div>          ")
            htmlSb.AppendLine("     </div>")

            cntResult = dtTemp.Select("[INS_STATUS]='A'").Count()
            totalcount = totalcount + cntResult
            htmlSb.AppendLine("     <div class='SummaryMain'>                                        ")
            htmlSb.AppendLine("     	<div class='SummaryCount' page_code='AS'>" & cntResult & "</div>")
            htmlSb.AppendLine("         <div class='SummaryNote' page_code='AS'>Approved Surgery Requests</div>        ")
            htmlSb.AppendLine("     </div>")

            cntResult = dtTemp.Select("[INS_STATUS]='R'").Count()
            totalcount = totalcount + cntResult
            htmlSb.AppendLine("      <div class='SummaryMain'>                                       ")
            htmlSb.AppendLine("     	<div class='SummaryCount' page_code='RS'>" & cntResult & "</div> ")
            htmlSb.AppendLine("         <div class='SummaryNote' page_code='RS'>Rejected Surgery Requests</div>        ")
            htmlSb.AppendLine("     </div>  ")


            cntResult = dtTemp.Select("[INS_STATUS]='Q'").Count()
            totalcount = totalcount + cntResult
            htmlSb.AppendLine("     <div class='SummaryMain'>                                        ")
            htmlSb.AppendLine("     	<div class='SummaryCount' page_code='QS'>" & cntResult & "</div>")
            htmlSb.AppendLine("         <div class='SummaryNote' page_code='QS'>Ext. Query Asked</div>        ")
            htmlSb.AppendLine("     </div>")

            cntResult = dtTemp.Select("[INS_STATUS]='D'").Count()
            totalcount = totalcount + cntResult
            htmlSb.AppendLine("      <div class='SummaryMain'>                                       ")
            htmlSb.AppendLine("     	<div class='SummaryCount' page_code='DS'>" & cntResult & "</div> ")
            htmlSb.AppendLine("         <div class='SummaryNote' page_code='DS'>Ext. Query Replied</div>        ")
            htmlSb.AppendLine("     </div>  ")

            ' W is counted only from the second query, matching the only table that renders that
            ' status.
            cntResult = dtTemp.Select("[INS_STATUS]='W'").Count()
            totalcount = totalcount + cntResult
            htmlSb.AppendLine("      <div class='SummaryMain'>                                       ")
            htmlSb.AppendLine("     	<div class='SummaryCount' page_code='WS'>" & cntResult & "</div> ")
            htmlSb.AppendLine("         <div class='SummaryNote' page_code='WS'>Ext. Query Submitted</div>        ")
            htmlSb.AppendLine("     </div>  ")

            ' Internal-query counts come from the first query, the same rows the pending table
            ' draws on for IS and ES.
            cntResult = dtSurgeryReq.Select("[INS_STATUS]='I'").Count()
            totalcount = totalcount + cntResult
            htmlSb.AppendLine("     <div class='SummaryMain'>                                        ")
            htmlSb.AppendLine("     	<div class='SummaryCount' page_code='IS'>" & cntResult & "</div>")
            htmlSb.AppendLine("         <div class='SummaryNote' page_code='IS'>Int. Query Asked</div>        ")
            htmlSb.AppendLine("     </div>")


            cntResult = dtSurgeryReq.Select("[INS_STATUS]='E'").Count()
            totalcount = totalcount + cntResult
            htmlSb.AppendLine("      <div class='SummaryMain'>                                       ")
            htmlSb.AppendLine("     	<div class='SummaryCount' page_code='ES'>" & cntResult & "</div> ")
            htmlSb.AppendLine("         <div class='SummaryNote' page_code='ES'>Int. Query Replied</div>        ")
            htmlSb.AppendLine("     </div>  ")


            ' The total is the sum of the nine counts above. Example: P 3, S 2, A 1, R 0, Q 1, D
            ' 0, W 0, I 2 and E 1 give 10. Rows from either query with any other status are not
            ' counted.
            cntResult = totalcount
            htmlSb.AppendLine("     <div class='SummaryMain'>                                        ")
            htmlSb.AppendLine("     	<div class='SummaryCount' page_code='TS'>" & cntResult & "</div>")
            htmlSb.AppendLine("         <div class='SummaryNote' page_code='TS'><b class='DocName'>Total Requests</b></div>  ")
            htmlSb.AppendLine("     </div>")
            ' Closes the scrolling container and then DivRightSummary.
            htmlSb.AppendLine("     </div>  ")
            htmlSb.AppendLine(" </div> ")

            ' The single write of the finished fragment, reached only if every step above
            ' succeeded.
            Response.Write(htmlSb.ToString)

        Catch ex As Exception
            ' Logs the method name, the exception message and the request's raw URL through
            ' GenFunction. The exception is not rethrown, so the caller receives no output from
            ' this method.
            getGenFun.AddToLogFile("Method : " & Reflection.MethodInfo.GetCurrentMethod.Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try

    End Sub


#End Region
End Class
