' Builds the HTML for the insurance reimbursement dashboard and writes it straight to the page
' response. One routine turns the request's date range and search values into query arguments and
' asks InsuranceBLL twice for bill rows in that range. Each result is copied into a table sorted
' newest request first. FilterBy then decides which of two tables is rendered: one for status R
' rows and one for rows of any status except R and Y. A summary panel of per-status counts and
' their total always follows. All markup collects in one StringBuilder and is written only after
' every section has been built.
Imports Cylaza.Mediware.CAS.Domain
Imports Cylaza.Mediware.CAS.Core
Imports System.Reflection
Imports System.Web
Imports System.Text

Partial Public Class InsAjaxRequest
    Inherits System.Web.UI.Page

#Region "Reimbursment Page"
    ''' <summary>
    ''' Every input arrives as a raw string, and the defaults let a caller send only FromDate. Both
    ''' dates are parsed as dd/MM/yyyy. FilterBy picks the sections: "R" shows only the request
    ''' table, "C" or "A" only the second table, and "ALL" shows both. The summary panel is rendered
    ''' whatever FilterBy holds. Work done before the Try block, such as parsing, the first query
    ''' and sorting, is not covered by its handler, so a failure there leaves this routine.
    ''' </summary>
    Private Sub INS_Reimbursment(ByVal FromDate As String, Optional ByVal ToDate As String = "", Optional ByVal pt_no As String = "", Optional ByVal pt_name As String = "", Optional ByVal bill_no As String = "", Optional ByVal bill_type As String = "", Optional ByVal Status As String = "All", Optional ByVal FilterBy As String = "ALL")
        Dim strBuilder As New StringBuilder
        Dim objInsBLL As New InsuranceBLL()
        Dim objPatientBll As New PatientBLL()
        Dim objSetBll As New SettingsBLL()
        Dim HospitalSettingsDto As New HospitalSettingsDto
        Dim dtBills As DataTable
        Dim dtFBcompleted As New DataTable
        Dim dtrequest As New DataTable
        Dim Navigation As String = ""
        Dim gen As New GenFunction

        HospitalSettingsDto = objSetBll.GetHospitalSettings()

        Dim dtPattemDate As New Date
        ' With no FromDate, the start of the range is today moved back by the period range stored
        ' in settings. If no period row exists, or its value is null, the range starts today.
        If FromDate = "" Then
            dtPattemDate = Date.Today
            Dim dtPeriod As DataTable = objInsBLL.GetInsurancePeriodRange()
            If (dtPeriod.Rows.Count > 0 Or Not dtPeriod.Rows.Count = 0) AndAlso Not IsDBNull(dtPeriod.Rows(0)("INC_PERIODRANGE")) Then
                Dim strPeriodDuration As String = IIf(IsDBNull(dtPeriod.Rows(0)("INC_PERIODRANGE")), "", dtPeriod.Rows(0)("INC_PERIODRANGE"))
                ' The stored range counts days and is negated to move back in time. For example, a
                ' stored "30" on 15/06 gives a start date of 16/05.
                dtPattemDate = dtPattemDate.AddDays(-CDbl(strPeriodDuration))
            End If
        ElseIf gen.ConvertToDate(FromDate, dtPattemDate, "dd/MM/yyyy") = False Then
            ' A FromDate that cannot be parsed as dd/MM/yyyy falls back to today rather than
            ' failing the request.
            dtPattemDate = Date.Today
        End If

        Dim dtPeriodToDate As Date
        ' An empty ToDate ends the range today. An unparseable ToDate is set to the start date, so
        ' the query covers a single day.
        If ToDate = "" Then
            dtPeriodToDate = Date.Today
        ElseIf gen.ConvertToDate(ToDate, dtPeriodToDate, "dd/MM/yyyy") = False Then
            dtPeriodToDate = dtPattemDate
        End If


        If pt_no.Trim.Length > 0 Then
            ' The typed patient number is normalised by PatientBLL before it is used as a filter.
            ' The normalised value is pushed back into the #txtPatientID field, so the user sees
            ' what was actually searched. JavaScriptStringEncode stops quotes in the value from
            ' breaking the script string.
            pt_no = objPatientBll.PatientNumberConvert(pt_no.Trim)
            RunScript("$('#txtPatientID').val('" & HttpUtility.JavaScriptStringEncode(pt_no) & "')", False)
            Navigation = "a"
        Else
            pt_no = ""
        End If
        If pt_name.Trim.Length > 0 Then
            pt_name = pt_name.Trim
            Navigation = "a"
        Else
            pt_name = ""
        End If
        If bill_no.Trim.Length > 0 Then
            Navigation = "a"
            ' Bill numbers are compared in six-digit zero-padded form. For example, "123" becomes
            ' "000123", and a value already six or more characters long is left unchanged.
            bill_no = bill_no.PadLeft(6, "0")
        Else
            bill_no = ""
        End If

        ' The dropdown's display label is mapped to the bill-type code that the query expects, and
        ' "--Select--" becomes "SEL". A label not listed here is passed to the query unchanged.
        If bill_type = "--Select--" Then
            bill_type = "SEL"
            Navigation = "a"
        ElseIf bill_type = "Op direct" Then
            bill_type = "RPC"
            Navigation = "a"
        ElseIf bill_type = "Billing" Then
            bill_type = "BIL"
            Navigation = "a"
        ElseIf bill_type = "Pharamcy" Then
            bill_type = "PBL"
            Navigation = "a"
        ElseIf bill_type = "IP Consolidate" Then
            bill_type = "IPC"
            Navigation = "a"
        ElseIf bill_type = "Op Consolidate" Then
            bill_type = "OPC"
            Navigation = "a"
        End If


        Navigation = Navigation.Trim
        If Right(Navigation.ToUpper, 4) = " AND" Then
            Navigation = Navigation.Substring(0, Navigation.Length - 4)
        ElseIf Right(Navigation.ToUpper, 3) = " OR" Then
            Navigation = Navigation.Substring(0, Navigation.Length - 3)
        End If

        Dim typ As String = "SEL"
        dtBills = New DataTable

        ' This first query passes an empty bill number, so it returns request rows for every bill
        ' in the range. The bill-number filter is applied afterwards in the Select expressions.
        ' Its result feeds the request table and the R count in the summary.
        dtBills = objInsBLL.GetBillDetailsIndmode(dtPattemDate, dtPeriodToDate, pt_no, pt_name, "", bill_type, typ, "Y", "", "Y")


        ' Sorting the view and copying it with ToTable produces a table whose rows are stored
        ' newest request date first. The later Select calls therefore list rows in that order.
        Dim dv As New DataView(dtBills)
        dv.Sort = "RID_RECVDDATE desc"

        dtrequest = dv.ToTable

        ' One format string from InsuranceBLL is used for every amount cell in both tables.
        Dim amt_Format As String = objInsBLL.FormatDecimal

        Try

            HospitalSettingsDto = objSetBll.GetHospitalSettings()


            strBuilder.AppendLine("<div id='DivDashBoardOP' class='LGShadow'  >")
            strBuilder.AppendLine("   	<div id='DivRight1' class='Sidetab' style='display:none'>Summary Information</div>")
            ' The request table appears only when FilterBy is "R" or "ALL".
            If FilterBy = "R" Or FilterBy = "ALL" Then
                strBuilder.AppendLine("   <h1>Reimbursement Request<img id='btnMaxMinOpPendingList' src='../img/Maximize16.png' class='NewButton' style='width:10px;height:10px;float:right;  margin-top: 5px;margin-right: 3px;' title='Maximize'> </h1>")
                strBuilder.AppendLine("   	<div id='DivOutPatListPending'   >")
                strBuilder.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblOpWaiting'>")
                strBuilder.AppendLine("    <thead>")
                strBuilder.AppendLine("      <tr>")
                strBuilder.AppendLine("        <th align='center'>Sl#</th>")
                strBuilder.AppendLine("        <th>Reimb.#</th>")
                strBuilder.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strBuilder.AppendLine("        <th>Req. Date</th>")
                strBuilder.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strBuilder.AppendLine("        <th>Patient ID</th>")
                strBuilder.AppendLine("        <th>Patient Name</th>")
                strBuilder.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strBuilder.AppendLine("        <th>Bill #</th>")
                strBuilder.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strBuilder.AppendLine("        <th>Bill Date  </th>")
                strBuilder.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strBuilder.AppendLine("        <th>Bill Type  </th>")
                strBuilder.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strBuilder.AppendLine("        <th>Doctor</th>")
                strBuilder.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strBuilder.AppendLine("        <th style='text-align: right;'>Amount</th>")
                strBuilder.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strBuilder.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strBuilder.AppendLine("      </tr>")
                strBuilder.AppendLine("     </thead>")
                strBuilder.AppendLine("     <tbody >")

                Dim i As Integer = 0

                ' Under "ALL" the rows are always those with status R. Otherwise the first letter
                ' of FilterBy picks the status. Single quotes in the bill number are doubled so
                ' the DataTable expression stays valid. For example, FilterBy "R" with bill
                ' "000123" yields "reimb_status='R' and billno='000123'". IIf evaluates both
                ' branches, so FilterBy must hold at least one character even when it is "ALL".
                For Each drBill As DataRow In IIf(FilterBy = "ALL", dtrequest.Select("reimb_status='R'" & IIf(bill_no = "", "", " and billno='" & bill_no.Replace("'", "''") & "'")), dtrequest.Select("reimb_status='" & FilterBy.Substring(0, 1) & "'" & IIf(bill_no = "", "", " and billno='" & bill_no.Replace("'", "''") & "'")))
                    ' The counter numbers the Sl# column and also tells afterwards whether any row
                    ' was rendered.
                    i = i + 1
                    strBuilder.AppendLine("<tr>")
                    strBuilder.AppendLine("<td>" & i & "</td>")
                    strBuilder.AppendLine("<td>")
                    strBuilder.AppendLine(drBill("Ri_no"))
                    strBuilder.AppendLine("</td>")
                    strBuilder.AppendLine("<td style='width:5px'></td>")
                    strBuilder.AppendLine("<td>")
                    strBuilder.AppendLine(drBill("RID_RECVDDATE"))
                    strBuilder.AppendLine("</td>")
                    strBuilder.AppendLine("<td style='width:5px'></td>")
                    strBuilder.AppendLine("<td>" & HttpUtility.HtmlEncode(drBill("pt_no")) & "</td>")
                    ' A name longer than ten characters after trimming is shown in bold and
                    ' repeated in the title attribute, so the full text appears on hover.
                    ' "ABCDEFGHIJK", with eleven characters, takes this branch.
                    If drBill("ptc_ptname").ToString.Trim.Length > 10 Then
                        strBuilder.AppendLine("<td style='font-weight:bold' title='" & HttpUtility.HtmlEncode(StrConv(drBill("ptc_ptname"), VbStrConv.Uppercase)) & "'>" & HttpUtility.HtmlEncode(StrConv(drBill("ptc_ptname"), VbStrConv.Uppercase)) & "</td>")
                    Else
                        strBuilder.AppendLine("<td>" & HttpUtility.HtmlEncode(StrConv(drBill("ptc_ptname"), VbStrConv.Uppercase)) & "</td>")
                    End If
                    strBuilder.AppendLine("<td style='width:5px'></td>")
                    strBuilder.AppendLine("<td>")
                    strBuilder.AppendLine(drBill("billno"))
                    strBuilder.AppendLine("</td>")
                    strBuilder.AppendLine("<td style='width:5px'></td>")
                    strBuilder.AppendLine("<td>")
                    strBuilder.AppendLine(drBill("billdate"))
                    strBuilder.AppendLine("</td>")
                    strBuilder.AppendLine("<td style='width:5px'></td>")
                    strBuilder.AppendLine("<td>")
                    ' The stored bill-type code is turned back into a display label. A code not
                    ' listed here leaves the cell empty.
                    If drBill("bltype") = "OPC" Then
                        strBuilder.AppendLine("Op Consolidate")
                    ElseIf drBill("bltype") = "IPC" Then
                        strBuilder.AppendLine("Ip Consolidate")
                    ElseIf drBill("bltype") = "BIL" Then
                        strBuilder.AppendLine("Billing")

                    ElseIf drBill("bltype") = "RPC" Then
                        strBuilder.AppendLine("Op Direct")

                    ElseIf drBill("bltype") = "PBL" Then
                        strBuilder.AppendLine("Pharmacy")
                    End If
                    strBuilder.AppendLine("</td>")
                    strBuilder.AppendLine("<td style='width:5px'></td>")
                    strBuilder.AppendLine("<td style=''>")
                    strBuilder.AppendLine(HttpUtility.HtmlEncode(drBill("doc_name")))
                    strBuilder.AppendLine("</td>")
                    strBuilder.AppendLine("<td style='width:5px;'></td>")
                    strBuilder.AppendLine("<td style='text-align:right'>")
                    ' Val turns a null or non-numeric credit into 0, so the amount cell still
                    ' renders with the shared format.
                    strBuilder.AppendLine(Format(Val(drBill("credit")), amt_Format))
                    strBuilder.AppendLine("</td>")



                    ' These data attributes carry the bill serial, bill type and reimbursement
                    ' serial on the PLink cell for client-side use. FormType REQ marks the row as
                    ' coming from the request table.
                    Dim strdataAttribites As String = ""
                    strdataAttribites = "data-billslno='" & drBill("billslno") & "'"
                    strdataAttribites = strdataAttribites & "data-billtype='" & drBill("bltype") & "'"
                    strdataAttribites = strdataAttribites & "data-ricslno='" & drBill("ric_slno") & "'"
                    strdataAttribites = strdataAttribites & "data-FormType='REQ'"

                    strBuilder.AppendLine("<td class='PLink' " & strdataAttribites & "  style='width:5px'></td>")
                    strBuilder.AppendLine("<td><div class='Completed RowLegend' title='Pending'>Requested</div></td>")

                    strBuilder.AppendLine("</tr>")
                Next
                ' When no row matched, a single full-width row with a message keeps the table from
                ' rendering empty.
                If i = 0 Then
                    strBuilder.AppendLine("<tr>")
                    strBuilder.AppendLine("<td colspan='22' style='text-align:center'>No Pending Reimbursement Requests !</td>")
                    strBuilder.AppendLine("</tr>")
                End If

                strBuilder.AppendLine("        </tbody></table>")
                strBuilder.AppendLine("    </div>")

            End If
            ' The second query passes the padded bill number to the database as well. The
            ' bill-number condition in the Select expressions below is applied again on top of
            ' that. This table feeds the second section and the C and A summary counts.
            dtBills = objInsBLL.GetBillDetailsIndmode(dtPattemDate, dtPeriodToDate, pt_no, pt_name, bill_no, bill_type, typ, "Y", "", "Y")

            Dim dv2 As New DataView(dtBills)
            dv2.Sort = "RID_RECVDDATE desc"

            dtFBcompleted = dv2.ToTable


            ' The second table appears for "ALL", "C" or "A", and so it is skipped when FilterBy
            ' is "R".
            If FilterBy = "ALL" Or FilterBy = "C" Or FilterBy = "A" Then

                strBuilder.AppendLine("   <h1>Reimbursement Pending Request <img id='btnMaxMinOpCompletedList' src='../img/Maximize16.png' class='NewButton' style='width:10px;height:10px;float:right;  margin-top: 7px;margin-right: 3px;' title='Maximize'></h1>")

                strBuilder.AppendLine("   	<div id='DivOutPatListCompleted'  >")
                strBuilder.AppendLine("    <table width='100%' border='0' cellspacing='0' cellpadding='4' class='CommonTable' id='tblFBCompleted'>")
                strBuilder.AppendLine("    <thead>")
                strBuilder.AppendLine("      <tr>")
                strBuilder.AppendLine("        <th align='center'>Sl#</th>")
                strBuilder.AppendLine("        <th>Reimb.#</th>")
                strBuilder.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strBuilder.AppendLine("        <th>Req. Date</th>")
                strBuilder.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strBuilder.AppendLine("        <th>Patient ID</th>")
                strBuilder.AppendLine("        <th>Patient Name</th>")
                strBuilder.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strBuilder.AppendLine("        <th>Bill #</th>")
                strBuilder.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strBuilder.AppendLine("        <th>Bill Date  </th>")
                strBuilder.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strBuilder.AppendLine("        <th>Bill Type  </th>")
                strBuilder.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strBuilder.AppendLine("        <th>Doctor</th>")
                strBuilder.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strBuilder.AppendLine("        <th style='text-align: right;'>Amount</th>")
                strBuilder.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strBuilder.AppendLine("        <th>&nbsp;&nbsp;</th>")
                strBuilder.AppendLine("      </tr>")
                strBuilder.AppendLine("     </thead>")
                strBuilder.AppendLine("     <tbody >")

                Dim i As Integer = 0

                ' Under "ALL" with no bill number, every row is iterated. Under "ALL" with a bill
                ' number, rows are chosen by bill only. Otherwise the first letter of FilterBy
                ' picks the status, so "A" gives "reimb_status='A'".
                For Each drBill As DataRow In IIf(FilterBy = "ALL", IIf(bill_no = "", dtFBcompleted.Rows, dtFBcompleted.Select("billno='" & bill_no.Replace("'", "''") & "'")), dtFBcompleted.Select("reimb_status='" & FilterBy.Substring(0, 1) & "'" & IIf(bill_no = "", "", " and billno='" & bill_no.Replace("'", "''") & "'")))
                    ' Rows with status R, which belong to the request table, and rows with status
                    ' Y are left out. Under "ALL", this table therefore shows every other status.
                    If drBill("reimb_status") <> "R" And drBill("reimb_status") <> "Y" Then
                        i = i + 1
                        strBuilder.AppendLine("<tr>")
                        strBuilder.AppendLine("<td>" & i & "</td>")
                        strBuilder.AppendLine("<td>")
                        strBuilder.AppendLine(drBill("Ri_no"))
                        strBuilder.AppendLine("</td>")
                        strBuilder.AppendLine("<td style='width:5px'></td>")
                        strBuilder.AppendLine("<td>")
                        strBuilder.AppendLine(drBill("RID_RECVDDATE"))
                        strBuilder.AppendLine("</td>")
                        strBuilder.AppendLine("<td style='width:5px'></td>")
                        strBuilder.AppendLine("<td>" & HttpUtility.HtmlEncode(drBill("pt_no")) & "</td>")
                        strBuilder.AppendLine("<td style='font-weight:bold;vertical-align:middle;text-overflow: ellipsis;max-width: 100px;' class='PInfoTd' valign='middle'>")
                        strBuilder.AppendLine(HttpUtility.HtmlEncode(StrConv(drBill("ptc_ptname"), VbStrConv.Uppercase)))
                        strBuilder.AppendLine("</td>")
                        strBuilder.AppendLine("<td style='width:5px'></td>")
                        strBuilder.AppendLine("<td>")
                        strBuilder.AppendLine(drBill("billno"))
                        strBuilder.AppendLine("</td>")
                        strBuilder.AppendLine("<td style='width:5px'></td>")
                        strBuilder.AppendLine("<td>")
                        strBuilder.AppendLine(drBill("billdate"))
                        strBuilder.AppendLine("</td>")
                        strBuilder.AppendLine("<td style='width:5px'></td>")
                        strBuilder.AppendLine("<td>")
                        If drBill("bltype") = "OPC" Then
                            strBuilder.AppendLine("Op Consolidate")
                        ElseIf drBill("bltype") = "IPC" Then
                            strBuilder.AppendLine("Ip Consolidate")
                        ElseIf drBill("bltype") = "BIL" Then
                            strBuilder.AppendLine("Billing")

                        ElseIf drBill("bltype") = "RPC" Then
                            strBuilder.AppendLine("Op Direct")

                        ElseIf drBill("bltype") = "PBL" Then
                            strBuilder.AppendLine("Pharmacy")
                        End If

                        strBuilder.AppendLine("</td>")
                        strBuilder.AppendLine("<td style='width:5px'></td>")
                        strBuilder.AppendLine("<td >")
                        strBuilder.AppendLine(HttpUtility.HtmlEncode(drBill("doc_name")))
                        strBuilder.AppendLine("</td>")
                        strBuilder.AppendLine("<td style='width:5px'></td>")
                        strBuilder.AppendLine("<td style='text-align:right'>")
                        strBuilder.AppendLine(Format(Val(drBill("credit")), amt_Format))
                        strBuilder.AppendLine("</td>")

                        'Process Button Condition

                        Dim strdataAttribites As String = ""
                        strdataAttribites = "data-billslno='" & drBill("billslno") & "'"
                        strdataAttribites = strdataAttribites & "data-billtype='" & drBill("bltype") & "'"
                        strdataAttribites = strdataAttribites & "data-ricslno='" & drBill("ric_slno") & "'"


                        ' The form type depends on status: C gives CHK and A gives ACK. Any other
                        ' status leaves the cell without a FormType attribute.
                        If drBill("reimb_status") = "C" Then
                            strdataAttribites = strdataAttribites & "data-FormType='CHK'"
                        ElseIf drBill("reimb_status") = "A" Then
                            strdataAttribites = strdataAttribites & "data-FormType='ACK'"
                        End If


                        strBuilder.AppendLine("<td class='PLink' " & strdataAttribites & "  style='width:5px'></td>")

                        ' The legend cell is written only for C and A. A row with any other status
                        ' has no final cell.
                        If drBill("reimb_status") = "C" Then

                            strBuilder.AppendLine("<td><div class='Consulted RowLegend' title='Sent'>Processed</div></td>")

                        ElseIf drBill("reimb_status") = "A" Then
                            strBuilder.AppendLine("<td><div class='Arrived RowLegend' title='Approved'>Acknowledged</div></td>")

                        End If



                        strBuilder.AppendLine("</tr>")

                    End If
                Next
                ' This is the same empty-table placeholder as in the request section, here counted
                ' only over rows that passed the status check.
                If i = 0 Then
                    strBuilder.AppendLine("<tr>")
                    strBuilder.AppendLine("<td colspan='22' style='text-align:center'>No  Reimbursement Pending Requests !</td>")
                    strBuilder.AppendLine("</tr>")
                End If
                strBuilder.AppendLine("        </tbody></table>")
                strBuilder.AppendLine("    </div>")

            End If
            ' This closes the DivDashBoardOP container opened at the start of the markup, before
            ' the summary panel begins.
            strBuilder.AppendLine(" </div>")
            Dim intTotalRequest As Integer = 0
            Dim intCount As Integer

            strBuilder.AppendLine("         <div id='DivRightSummary' class='LGShadow Clsdisplay'  >                  ")
            strBuilder.AppendLine("         <div id='DivSummaryCap'><img id='imgSummExpand' src='../img/Hide.png' alt='' style='top: 200px;position: absolute;left: -3px;'/></div>                  ")
            strBuilder.AppendLine(" 	<h1 style='margin-top: 0px;'>Summary Information</h1>             ")
            strBuilder.AppendLine("      <!-- Summary Values and Notes -->   <div style='height: 392px;overflow: auto;'>                              ")
            strBuilder.AppendLine("     <div class='SummaryMain'>                                        ")


            ' The R count comes from the first table, and the C and A counts from the second. Each
            ' count re-applies the bill-number condition, so the summary matches the filtered
            ' lists whatever FilterBy is.
            intCount = dtrequest.Select("[reimb_status]='R'" & IIf(bill_no = "", "", " and billno='" & bill_no.Replace("'", "''") & "'")).Count()
            intTotalRequest = intTotalRequest + intCount
            strBuilder.AppendLine("     	<div class='SummaryCount' page_code='R'>" & intCount & "</div>")
            strBuilder.AppendLine("         <div class='SummaryNote' page_code='R'>Requests</div>          ")
            strBuilder.AppendLine("     </div>")

            intCount = dtFBcompleted.Select("[reimb_status]='C'" & IIf(bill_no = "", "", " and billno='" & bill_no.Replace("'", "''") & "'")).Count()
            intTotalRequest = intTotalRequest + intCount
            strBuilder.AppendLine("     <div class='SummaryMain'>                                        ")
            strBuilder.AppendLine("     	<div class='SummaryCount' page_code='C'>" & intCount & "</div>")
            strBuilder.AppendLine("         <div class='SummaryNote' page_code='C'>Processed</div>          ")
            strBuilder.AppendLine("     </div>")

            intCount = dtFBcompleted.Select("[reimb_status]='A'" & IIf(bill_no = "", "", " and billno='" & bill_no.Replace("'", "''") & "'")).Count()
            intTotalRequest = intTotalRequest + intCount
            strBuilder.AppendLine("     <div class='SummaryMain'>                                        ")
            strBuilder.AppendLine("     	<div class='SummaryCount' page_code='A'>" & intCount & "</div>")
            strBuilder.AppendLine("         <div class='SummaryNote' page_code='A'>Acknowledged</div>        ")
            strBuilder.AppendLine("     </div>")


            ' The total is the sum of the three status counts. For example, 4 requests, 2
            ' processed and 1 acknowledged give 7. Rows of any other status are not counted.
            intCount = intTotalRequest
            strBuilder.AppendLine("     <div class='SummaryMain'>                                        ")
            strBuilder.AppendLine("     	<div class='SummaryCount' page_code='TPRE'>" & intCount & "</div>")
            strBuilder.AppendLine("         <div class='SummaryNote' page_code='TPRE'><b class='DocName'>Total Requests</b></div>  ")
            strBuilder.AppendLine("     </div>")

            strBuilder.AppendLine("     </div>")
            strBuilder.AppendLine(" </div> ")

            ' The whole page fragment is written in one call at the end. An exception inside the
            ' Try therefore sends none of this markup.
            Response.Write(strBuilder.ToString())

        Catch ex As Exception
            ' The failure is logged with the method name, the exception message and the raw
            ' request URL. No error text is written to the response.
            gen.AddToLogFile("Method : " & MethodBase.GetCurrentMethod().Name & " , Exception: " & ex.Message & " Exception Path : " & HttpContext.Current.Request.RawUrl, ex, "", "")
        End Try
    End Sub


#End Region


End Class
