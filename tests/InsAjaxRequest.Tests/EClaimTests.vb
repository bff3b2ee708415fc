Imports System.Text.RegularExpressions

''' <summary>
''' E-claim files and bills, reimbursement status and reimbursement requests.
''' </summary>
Public Class EClaimTests

    ''' <summary>
    ''' Query fragment covering one whole month, day first. REM-2, stamped late on the range's last
    ''' day, is still expected, so the upper bound takes in the whole end day.
    ''' </summary>
    Private Const Range As String = "FDate=01/03/2026&TDate=31/03/2026"

    ''' <summary>
    ''' The data rows of a fragment (rows whose first cell is the serial number), as cell texts without
    ''' tags. Split on "</tr>" because some handlers write no opening tag.
    ''' </summary>
    Private Shared Function DataRows(ByVal html As String) As List(Of String())
        Dim rows As New List(Of String())
        ' Splitting on closing tags keeps each row's cells together even where a handler omits the
        ' opening <tr>. The text after the last </tr> forms a chunk too; the digit test drops it
        ' when it holds no numbered row.
        For Each chunk As String In html.Split({"</tr>"}, StringSplitOptions.None)
            ' The non-greedy match with Singleline lets a cell span several lines. Inner tags such
            ' as <b> are stripped and the text trimmed, e.g. "<td><b> 7 </b></td>" gives "7".
            Dim cells As String() = Regex.Matches(chunk, "<td[^>]*>(.*?)</td>", RegexOptions.Singleline) _
                .Cast(Of Match)().Select(Function(m) Regex.Replace(m.Groups(1).Value, "<[^>]+>", "").Trim()).ToArray()
            ' Only chunks whose first cell is all digits count. This drops header rows and the "No
            ' Data Found !" row, so an empty answer yields an empty list.
            If cells.Length > 0 AndAlso Regex.IsMatch(cells(0), "^\d+$") Then rows.Add(cells)
        Next
        Return rows
    End Function

    Private Shared Sub Masters()
        ' Deleting the fixed codes first lets each test seed the same master rows again without
        ' key clashes, whatever ran before.
        Execute("DELETE FROM PATIENT WHERE PT_NO IN ('0000000501', '0000000502')")
        Execute("DELETE FROM TPA WHERE TP_CODE IN ('ET1', 'ET2')")
        Execute("DELETE FROM INSURANCE_COMPANY WHERE IN_CODE IN ('EI1', 'EI2')")
        Execute("DELETE FROM POLICY WHERE PO_CODE IN ('EP1', 'EP2')")
        Execute("DELETE FROM DOCTOR WHERE DO_CODE IN ('ED1', 'ED2')")
        ' Patient numbers are stored ten digits long, which the patient-number filter relies on
        ' when a short number is sent. Names are stored in lower case, so listings that print them
        ' in upper or proper case are converting them.
        Execute("INSERT INTO PATIENT VALUES ('0000000501', 'Mr.', 'ali hassan', 'M', NULL, NULL, NULL), ('0000000502', 'Mrs', 'sara al mansoori', 'F', NULL, NULL, NULL)")
        Execute("INSERT INTO TPA (TP_CODE, TPC_NAME) VALUES ('ET1', 'NEXTCARE TPA'), ('ET2', 'NAS ADMIN')")
        ' Each company belongs to one TPA and each policy to one company. The listings print these
        ' names in place of the codes held in the bill rows.
        Execute("INSERT INTO INSURANCE_COMPANY (IN_CODE, INC_DESC, TP_CODE) VALUES ('EI1', 'OMAN INSURANCE', 'ET1'), ('EI2', 'DAMAN', 'ET2')")
        Execute("INSERT INTO POLICY (PO_CODE, POC_NAME, IN_CODE) VALUES ('EP1', 'Gold Plan', 'EI1'), ('EP2', 'Basic Plan', 'EI2')")
        Execute("INSERT INTO DOCTOR (DO_CODE, DOC_NAME, HO_CODE) VALUES ('ED1', 'Dr Sam Lee', '01'), ('ED2', 'Dr Rana Aziz', '01')")
    End Sub

    ' ---- Remittance files ----

    Private Shared Sub Files()
        ' EC_FILE is emptied before seeding so that the row counts in the assertions are exact.
        Execute("DELETE FROM EC_FILE")
        ' The fifth value selects the list a file appears in. Files marked 1 appear as ReSub in
        ' the details and claim-files lists; files marked 0 and 2 appear in the attended and
        ' not-attended lists.
        Execute("INSERT INTO EC_FILE VALUES (1, 'REM-1', 'ra1.xml', '2026-03-05 10:30:00', 1, 1234.5, 1000, 234.5, 12)")
        Execute("INSERT INTO EC_FILE VALUES (2, 'REM-2', 'ra2.xml', '2026-03-31 23:00:00', 1, 300, 0, 300, 2)")
        ' Null amounts print as "0.00" in the lists, while a null last column (row 4) prints as an
        ' empty cell.
        Execute("INSERT INTO EC_FILE VALUES (3, 'REM-3', 'sub3.xml', '2026-03-01', 0, 500, NULL, NULL, 7)")
        Execute("INSERT INTO EC_FILE VALUES (4, 'REM-4', 'sub4.xml', '2026-03-10', 2, 80.25, 80.25, 0, NULL)")
        ' Rows 5 and 6 fall one day before the range and one day after it, so both bounds are
        ' checked.
        Execute("INSERT INTO EC_FILE VALUES (5, 'REM-5', 'old.xml', '2026-02-28', 1, 10, 10, 0, 1)")
        Execute("INSERT INTO EC_FILE VALUES (6, 'REM-6', 'late.xml', '2026-04-01', 0, 10, 10, 0, 1)")
    End Sub

    ''' <summary>
    ''' Amounts carry thousands separators and two decimals, e.g. 1234.5 gives "1,234.50". The last
    ''' seeded column, the count, is not shown in this list.
    ''' </summary>
    <Fact>
    Public Sub DetailsOfFilesListsTheResubmissionFilesOfTheRange()
        Files()
        Dim rows As List(Of String()) = DataRows(GetPage("ReqType=EC_GetDetailsOfFiles&" & Range))
        Assert.Equal(2, rows.Count)
        Assert.Equal({"1", "05/03/2026", "REM-1", "ra1.xml", "1,234.50", "1,000.00", "234.50", "", "ReSub"}, rows(0))
        Assert.Equal({"2", "31/03/2026", "REM-2", "ra2.xml", "300.00", "0.00", "300.00", "", "ReSub"}, rows(1))
    End Sub

    <Fact>
    Public Sub DetailsOfNotAttendedFilesListsTheOtherFilesOfTheRange()
        Files()
        Dim rows As List(Of String()) = DataRows(GetPage("ReqType=EC_GetDetailsOfNotAttendedFiles&" & Range))
        Assert.Equal(2, rows.Count)
        ' Here the fourth cell is empty and the file name moves to the fifth, so this layout
        ' differs from the resubmission details list.
        Assert.Equal({"1", "01/03/2026", "REM-3", "", "sub3.xml", "500.00", "0.00", "0.00", ""}, rows(0))
        Assert.Equal({"2", "10/03/2026", "REM-4", "", "sub4.xml", "80.25", "80.25", "0.00", ""}, rows(1))
    End Sub

    <Fact>
    Public Sub DetailsOfAttendedFilesAddsTheClaimCount()
        Files()
        Dim rows As List(Of String()) = DataRows(GetPage("ReqType=EC_GetDetailsOfAttendedFiles&" & Range))
        Assert.Equal(2, rows.Count)
        ' The claim count from the last seeded column sits in the eighth cell, and REM-4's null
        ' count gives an empty cell.
        Assert.Equal({"1", "01/03/2026", "REM-3", "sub3.xml", "500.00", "0.00", "0.00", "7", ""}, rows(0))
        Assert.Equal({"2", "10/03/2026", "REM-4", "sub4.xml", "80.25", "80.25", "0.00", "", ""}, rows(1))
    End Sub

    <Fact>
    Public Sub ClaimFilesListsTheResubmittedFilesWithTheirDate()
        Files()
        Dim rows As List(Of String()) = DataRows(GetPage("ReqType=EC_GetClaimFiles&" & Range))
        Assert.Equal(2, rows.Count)
        ' Same files as the details list, labelled "ReSubmitted". REM-2's zero paid amount is
        ' pinned as "0.0", with one decimal, so the test fixes the zero format of this list.
        Assert.Equal({"1", "05/03/2026", "REM-1", "", "ra1.xml", "1,234.50", "1,000.00", "234.50", "", "ReSubmitted"}, rows(0))
        Assert.Equal({"2", "31/03/2026", "REM-2", "", "ra2.xml", "300.00", "0.0", "300.00", "", "ReSubmitted"}, rows(1))
    End Sub

    ' ---- Held bills and submissions ----

    Private Shared Sub HeldBills()
        ' Held bills need the masters because the listings print company and policy names rather
        ' than codes.
        Masters()
        Execute("DELETE FROM EC_HELD_BILL")
        ' Type S rows belong to the submitted-bills list and R rows to the resubmitted list. Row 4
        ' is dated after the range, row 2 has no policy and row 3 has no amount.
        Execute("INSERT INTO EC_HELD_BILL VALUES (1, 'S', 'EI1', 'ET1', 'EP1', '0000000501', 'INV-11', '2026-03-07', 1500)")
        Execute("INSERT INTO EC_HELD_BILL VALUES (2, 'S', 'EI1', 'ET1', NULL, '0000000502', 'INV-12', '2026-03-02', 20.5)")
        Execute("INSERT INTO EC_HELD_BILL VALUES (3, 'S', 'EI2', 'ET2', 'EP2', '0000000502', 'INV-13', '2026-03-03', NULL)")
        Execute("INSERT INTO EC_HELD_BILL VALUES (4, 'S', 'EI1', 'ET1', 'EP1', '0000000501', 'INV-14', '2026-04-01', 5)")
        Execute("INSERT INTO EC_HELD_BILL VALUES (5, 'R', 'EI1', 'ET1', 'EP1', '0000000501', 'INV-21', '2026-03-09', 75)")
        Execute("INSERT INTO EC_HELD_BILL VALUES (6, 'R', 'EI2', 'ET2', 'EP2', '0000000502', 'INV-22', '2026-03-04', 60)")
    End Sub

    <Fact>
    Public Sub HoldedSubmittedBillsListsTheHeldSubmissionBills()
        HeldBills()
        Dim rows As List(Of String()) = DataRows(GetPage("ReqType=EC_HoldedSubmittedBills&" & Range))
        Assert.Equal(3, rows.Count)
        ' Rows sort by company name. Within the one company, the earlier bill, which is also the
        ' one without a policy, comes first. The null policy prints as empty and the null amount
        ' as "0.00".
        Assert.Equal({"1", "DAMAN", "Basic Plan", "0000000502", "INV-13", "03/03/2026", "0.00"}, rows(0))
        Assert.Equal({"2", "OMAN INSURANCE", "", "0000000502", "INV-12", "02/03/2026", "20.50"}, rows(1))
        Assert.Equal({"3", "OMAN INSURANCE", "Gold Plan", "0000000501", "INV-11", "07/03/2026", "1,500.00"}, rows(2))
    End Sub

    <Fact>
    Public Sub HoldedResubmittedBillsListsTheHeldResubmissionBills()
        HeldBills()
        Dim rows As List(Of String()) = DataRows(GetPage("ReqType=EC_HoldedResubmittedBills&" & Range))
        Assert.Equal(2, rows.Count)
        Assert.Equal({"1", "DAMAN", "Basic Plan", "0000000502", "INV-22", "04/03/2026", "60.00"}, rows(0))
        Assert.Equal({"2", "OMAN INSURANCE", "Gold Plan", "0000000501", "INV-21", "09/03/2026", "75.00"}, rows(1))
    End Sub

    <Fact>
    Public Sub HoldedBillsNarrowByCompanyAndTpaOfTheQueryString()
        HeldBills()
        Dim rows As List(Of String()) = DataRows(GetPage("ReqType=EC_HoldedSubmittedBills&" & Range & "&company=EI1"))
        ' company alone keeps both in-range S bills of that company, and tpa alone keeps the other
        ' TPA's bill. When both are given, a row must match both; a pair that matches no row gives
        ' the "No Data Found !" text.
        Assert.Equal({"INV-12", "INV-11"}, rows.Select(Function(r) r(4)).ToArray())
        rows = DataRows(GetPage("ReqType=EC_HoldedSubmittedBills&" & Range & "&tpa=ET2"))
        Assert.Equal({"INV-13"}, rows.Select(Function(r) r(4)).ToArray())
        rows = DataRows(GetPage("ReqType=EC_HoldedResubmittedBills&" & Range & "&company=EI1&tpa=ET1"))
        Assert.Equal({"INV-21"}, rows.Select(Function(r) r(4)).ToArray())
        Assert.Contains("No Data Found !", GetPage("ReqType=EC_HoldedResubmittedBills&" & Range & "&company=EI1&tpa=ET2"))
    End Sub

    <Fact>
    Public Sub ClaimBillsListsTheSubmissionBatchesOfTheRange()
        Masters()
        Execute("DELETE FROM EC_SUBMISSION")
        ' The seventh value is the submission date that the range filters on. S-099 has its later
        ' date inside the range but its submission date before it, so it is left out.
        Execute("INSERT INTO EC_SUBMISSION VALUES ('S-100', 'DHPO-77', 'ET1', 'EI1', 14, 9876.5, '2026-03-02', '2026-03-04')")
        Execute("INSERT INTO EC_SUBMISSION VALUES ('S-101', NULL, 'ET2', 'EI2', 3, 120, '2026-03-20', NULL)")
        Execute("INSERT INTO EC_SUBMISSION VALUES ('S-099', 'DHPO-76', 'ET1', 'EI1', 1, 1, '2026-02-27', '2026-03-02')")
        Dim rows As List(Of String()) = DataRows(GetPage("ReqType=EC_GetClaimBills&" & Range))
        Assert.Equal(2, rows.Count)
        ' TPA and company names come back in proper case, with each word capitalised and the rest
        ' lowered. 9876.5 prints as "9,876.50" and a null date as an empty cell.
        Assert.Equal({"1", "Nextcare Tpa", "Oman Insurance", "S-100", "", "DHPO-77", "", "14", "", "9,876.50", "04/03/2026"}, rows(0))
        Assert.Equal({"2", "Nas Admin", "Daman", "S-101", "", "", "", "3", "", "120.00", ""}, rows(1))
    End Sub

    ' ---- Reimbursement status ----

    Private Shared Sub Reimbursements()
        Masters()
        ' The stage dates of the four rows are placed so that each status list picks a different
        ' subset.
        Execute("DELETE FROM INS_REIMBURSEMENT")
        ' slno, RI_NO, RID_DATE, PT_NO, BILLSLNO, BILLNO, BILLDATE, BLTYPE, DO_CODE, CREDIT, status,
        ' received, cheque, acknowledged, returned, due
        Execute("INSERT INTO INS_REIMBURSEMENT VALUES (1, 'RI-1', '2026-03-01', '0000000501', 11, '000123', '2026-02-20', 'BIL', 'ED1', 250, 'R', '2026-03-05', '2026-03-12', '2026-03-20', '2026-03-25', '2026-04-05')")
        Execute("INSERT INTO INS_REIMBURSEMENT VALUES (2, 'RI-2', '2026-03-02', '0000000502', 12, '000124', '2026-02-21', 'OPC', 'ED2', 1200.5, 'C', '2026-03-03', '2026-03-10', '2026-03-18', '2026-03-22', NULL)")
        ' RI-3 and RI-4 were raised before the range, yet later stage dates of theirs fall inside
        ' it. This shows that each status list filters on its own stage date, not on the request
        ' date.
        Execute("INSERT INTO INS_REIMBURSEMENT VALUES (3, 'RI-3', '2026-02-10', '0000000501', 13, '000125', '2026-02-01', 'PBL', 'ED1', 80, 'A', '2026-02-15', '2026-04-01', '2026-03-02', NULL, NULL)")
        Execute("INSERT INTO INS_REIMBURSEMENT VALUES (4, 'RI-4', '2026-02-11', '0000000502', 14, '000126', '2026-02-02', 'IPC', 'ED2', 40, 'Y', '2026-02-28', '2026-03-02', NULL, '2026-04-05', NULL)")
    End Sub

    <Theory>
    <InlineData("ReimbursementStatus", "Receive Date", "RI-2:03/03/2026|RI-1:05/03/2026")>
    <InlineData("ReimbursementStatus1", "Check Date", "RI-4:02/03/2026|RI-2:10/03/2026|RI-1:12/03/2026")>
    <InlineData("ReimbursementStatus2", "Acknowledge Date", "RI-3:02/03/2026|RI-2:18/03/2026|RI-1:20/03/2026")>
    <InlineData("ReimbursementStatus3", "Return Date", "RI-2:22/03/2026|RI-1:25/03/2026")>
    Public Sub ReimbursementStatusListsTheStageOfTheRangeWithItsDate(ByVal reqType As String, ByVal label As String, ByVal expected As String)
        ' Each variant lists rows whose own stage date (received, cheque, acknowledged or
        ' returned) lies in the range, in ascending order of that date, with the date in the
        ' eighth cell. RI-3's cheque date and RI-4's return date lie after the range, so those
        ' rows are missing from those two lists.
        Reimbursements()
        Dim html As String = GetPage("ReqType=" & reqType & "&" & Range)
        Assert.Contains("<td><b>" & label & "</b></td>", html)
        Dim rows As List(Of String()) = DataRows(html)
        Assert.Equal(expected, String.Join("|", rows.Select(Function(r) r(1) & ":" & r(7))))
        Dim ri1 As String() = rows.Last()
        ' The following six cells hold the request number, request date, patient number, name as
        ' stored in lower case, bill number and bill date. The ninth cell holds the due date.
        Assert.Equal({"RI-1", "01/03/2026", "0000000501", "ali hassan", "000123", "20/02/2026"}, ri1.Skip(1).Take(6).ToArray())
        Assert.Equal("05/04/2026", ri1(8))
    End Sub

    ' ---- Reimbursement requests ----

    Private Const Reimb As String = "ReqType=INS_Reimbursment&Fdte=01/02/2026&Tdte=31/03/2026"

    ''' <summary>The request table, the processed/acknowledged table and the summary counts.</summary>
    Private Shared Function Sections(ByVal html As String) As (Requests As List(Of String()), Processed As List(Of String()), Summary As String)
        ' Cuts the page at the second table's id and at the summary div. When the second table is
        ' absent, everything before the summary is taken as the request table. The summary div
        ' must be present, or Substring receives -1 and throws.
        Dim iSecond As Integer = html.IndexOf("id='tblFBCompleted'")
        Dim iSummary As Integer = html.IndexOf("id='DivRightSummary'")
        Dim first As String = If(iSecond < 0, html.Substring(0, iSummary), html.Substring(0, iSecond))
        Dim second As String = If(iSecond < 0, "", html.Substring(iSecond, iSummary - iSecond))
        ' Counts are read from the divs tagged with page_code and joined in page order, e.g.
        ' "R=2,C=1,A=1,TPRE=4".
        Dim counts As String = String.Join(",", Regex.Matches(html, "page_code='(\w+)'>(\d+)</div>").Cast(Of Match)().Select(Function(m) m.Groups(1).Value & "=" & m.Groups(2).Value))
        Return (DataRows(first), DataRows(second), counts)
    End Function

    <Fact>
    Public Sub ReimbursmentListsRequestsThenProcessedAndAcknowledgedBills()
        Reimbursements()
        ' RI-5 adds a second pending request with no doctor and bill type RPC, so the ordering and
        ' the empty doctor cell can be checked.
        Execute("INSERT INTO INS_REIMBURSEMENT VALUES (5, 'RI-5', '2026-03-01', '0000000502', 15, '000127', '2026-02-25', 'RPC', NULL, 99.5, 'R', '2026-03-07', NULL, NULL, NULL, NULL)")
        Dim s = Sections(GetPage(Reimb & "&ptno=&ptname=&Billno=&Billtype=--Select--&Filter=ALL"))
        ' Requests, newest first.
        Assert.Equal(2, s.Requests.Count)
        ' Newest first by received date, so RI-5 precedes RI-1. Names are upper case here and bill
        ' types appear as words: RPC as Op Direct, BIL as Billing. The missing doctor leaves an
        ' empty cell.
        Assert.Equal({"1", "RI-5", "", "07/03/2026", "", "0000000502", "SARA AL MANSOORI", "", "000127", "", "25/02/2026", "", "Op Direct", "", "", "", "99.50", "", "Requested"}, s.Requests(0))
        Assert.Equal({"2", "RI-1", "", "05/03/2026", "", "0000000501", "ALI HASSAN", "", "000123", "", "20/02/2026", "", "Billing", "", "Dr Sam Lee", "", "250.00", "", "Requested"}, s.Requests(1))
        ' Processed and acknowledged, newest first; the returned bill (Y) is left out.
        Assert.Equal({"RI-2:03/03/2026:Op Consolidate:1200.50:Processed", "RI-3:15/02/2026:Pharmacy:80.00:Acknowledged"},
                     s.Processed.Select(Function(r) r(1) & ":" & r(3) & ":" & r(12) & ":" & r(16) & ":" & r(18)).ToArray())
        ' Status R counts as Requested, C as Processed and A as Acknowledged. TPRE is their sum,
        ' 2+1+1=4, and RI-4, with status Y, is counted nowhere.
        Assert.Equal("R=2,C=1,A=1,TPRE=4", s.Summary)
    End Sub

    <Fact>
    Public Sub ReimbursmentNarrowsByBillTypePatientNameAndBillNo()
        Reimbursements()
        ' The chosen bill type reaches both queries (it used to be replaced by "SEL").
        Dim s = Sections(GetPage(Reimb & "&ptno=&ptname=&Billno=&Billtype=Billing&Filter=ALL"))
        ' Billing keeps only RI-1, which is pending, so the processed table is empty and the
        ' counts follow the same filter.
        Assert.Equal({"RI-1"}, s.Requests.Select(Function(r) r(1)).ToArray())
        Assert.Empty(s.Processed)
        Assert.Equal("R=1,C=0,A=0,TPRE=1", s.Summary)
        s = Sections(GetPage(Reimb & "&ptno=&ptname=&Billno=&Billtype=Op%20Consolidate&Filter=ALL"))
        Assert.Empty(s.Requests)
        Assert.Equal({"RI-2"}, s.Processed.Select(Function(r) r(1)).ToArray())
        ' A patient number is padded to ten digits; a name matches in part, whatever its case.
        s = Sections(GetPage(Reimb & "&ptno=502&ptname=&Billno=&Billtype=--Select--&Filter=ALL"))
        ' Patient 502 is padded to 0000000502, which matches RI-2 (C) and RI-4 (Y); only RI-2 is
        ' counted.
        Assert.Equal("R=0,C=1,A=0,TPRE=1", s.Summary)
        s = Sections(GetPage(Reimb & "&ptno=&ptname=Hass&Billno=&Billtype=--Select--&Filter=ALL"))
        ' "Hass" matches part of the stored lower-case name, picking RI-1 from the requests and
        ' RI-3 from the processed bills.
        Assert.Equal({"RI-1"}, s.Requests.Select(Function(r) r(1)).ToArray())
        Assert.Equal({"RI-3"}, s.Processed.Select(Function(r) r(1)).ToArray())
        ' A bill number is padded to six digits and matched exactly.
        s = Sections(GetPage(Reimb & "&ptno=&ptname=&Billno=124&Billtype=--Select--&Filter=ALL"))
        ' Bill number 124 becomes 000124 and matches RI-2 alone.
        Assert.Equal("R=0,C=1,A=0,TPRE=1", s.Summary)
        Assert.Equal({"RI-2"}, s.Processed.Select(Function(r) r(1)).ToArray())
    End Sub

    <Fact>
    Public Sub ReimbursmentFilterShowsOneSection()
        Reimbursements()
        Dim html As String = GetPage(Reimb & "&ptno=&ptname=&Billno=&Billtype=--Select--&Filter=A")
        ' Filter A leaves out the request table entirely, yet the summary still counts every
        ' status, so the counters ignore the filter.
        Assert.DoesNotContain("id='tblOpWaiting'", html)
        Dim s = Sections(html)
        Assert.Equal({"RI-3"}, s.Processed.Select(Function(r) r(1)).ToArray())
        Assert.Equal("R=1,C=1,A=1,TPRE=3", s.Summary)
        html = GetPage(Reimb & "&ptno=&ptname=&Billno=&Billtype=--Select--&Filter=R")
        ' Filter R does the reverse and drops the processed table; Sections then treats everything
        ' before the summary as the request table.
        Assert.DoesNotContain("id='tblFBCompleted'", html)
        Assert.Equal({"RI-1"}, Sections(html).Requests.Select(Function(r) r(1)).ToArray())
    End Sub

    ' ---- Empty answers ----

    <Fact>
    Public Sub EmptyRangesAnswerWithTheNoDataRows()
        Files()
        HeldBills()
        Reimbursements()
        ' EC_SUBMISSION has no seeding helper, so it is emptied here to keep the claim-bills
        ' request independent of rows left by another test.
        Execute("DELETE FROM EC_SUBMISSION")
        ' A month before every seeded row, so each list must come back empty.
        Const Empty As String = "FDate=01/01/2025&TDate=31/01/2025"
        For Each reqType As String In {"EC_GetDetailsOfFiles", "EC_GetDetailsOfNotAttendedFiles", "EC_GetDetailsOfAttendedFiles", "EC_GetClaimFiles",
                                       "EC_HoldedSubmittedBills", "EC_HoldedResubmittedBills", "EC_GetClaimBills",
                                       "ReimbursementStatus", "ReimbursementStatus1", "ReimbursementStatus2", "ReimbursementStatus3"}
            Dim html As String = GetPage("ReqType=" & reqType & "&" & Empty)
            ' The message sits in a table cell, and DataRows drops it because its first cell is
            ' not a number.
            Assert.Contains("No Data Found !</td>", html)
            Assert.Empty(DataRows(html))
        Next
        Dim reimb As String = GetPage("ReqType=INS_Reimbursment&Fdte=01/01/2025&Tdte=31/01/2025&ptno=&ptname=&Billno=&Billtype=--Select--&Filter=ALL")
        Assert.Contains("No Pending Reimbursement Requests !", reimb)
        ' Both reimbursement messages are matched exactly, including the double space in the
        ' second.
        Assert.Contains("No  Reimbursement Pending Requests !", reimb)
        ' With nothing in range, every counter, TPRE included, is zero.
        Assert.Equal("R=0,C=0,A=0,TPRE=0", Sections(reimb).Summary)
    End Sub

End Class
