Imports System.Globalization
Imports System.Text.RegularExpressions

''' <summary>
''' The surgery request lists (PSRequestSUR, INS_DashBoardPSRequestSUR), the pre-request lists
''' (PARequest, INS_DashBoardPreRequest) and the pre-approval table (PREAPPROVAL).
''' </summary>
Public Class SurgeryPreRequestTests

    ''' <summary>
    ''' Read once for the class, so every inserted date and every expected date string comes from
    ''' the same day.
    ''' </summary>
    Private Shared ReadOnly Today As Date = Date.Today
    ''' <summary>
    ''' The photo link the site writes for patient 701, whose PATIENT row names p701.jpg; rows of
    ''' that patient must carry it.
    ''' </summary>
    Private Const Photo701 As String = "src='http://127.0.0.1:8080/Images/PatientPhoto/p701.jpg'"

    ''' <summary>
    ''' Day, month and year with slashes, the form the pages take in their date query values and
    ''' write in PREAPPROVAL cells; the invariant culture keeps the slash from following the
    ''' machine's date separator.
    ''' </summary>
    Private Shared Function Dmy(ByVal d As Date) As String
        Return d.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Empty request tables and the masters the rows name: patients 701 (photo, 40 years old) and
    ''' 702, TPAs STP1/STP2, insurers SIN1/SIN2, policy SPO1, doctors SDO1/SDO2.
    ''' </summary>
    Private Shared Sub Reset()
        ' Request tables are emptied whole, so each test sees only the rows it adds itself.
        Execute("DELETE FROM INS_SURGERYREQ")
        Execute("DELETE FROM INS_PREAPPROVAL")
        ' Removes every preapproval document and the two serials the attached-files test inserts,
        ' so that insert can run again.
        Execute("DELETE FROM INS_DOCUMENT WHERE IDC_DOCTYPE = 'Preapproval' OR IDN_SLNO IN (9301, 9302)")
        Execute("DELETE FROM PATIENT WHERE PT_NO IN ('0000000701', '0000000702')")
        Execute("DELETE FROM TPA WHERE TP_CODE IN ('STP1', 'STP2')")
        Execute("DELETE FROM INSURANCE_COMPANY WHERE IN_CODE IN ('SIN1', 'SIN2')")
        Execute("DELETE FROM POLICY WHERE PO_CODE = 'SPO1'")
        Execute("DELETE FROM DOCTOR WHERE DO_CODE IN ('SDO1', 'SDO2')")
        ' Birth date exactly forty years back, so the lists show an age of 40.
        Execute("INSERT INTO PATIENT VALUES ('0000000701', 'Mr.', 'john smith', 'M', @p0, NULL, 'p701.jpg')", Today.AddYears(-40))
        Execute("INSERT INTO PATIENT VALUES ('0000000702', 'Mrs', 'mary jones', 'F', NULL, NULL, NULL)")
        ' Names are stored in upper case; the lists are expected to show some of them title-cased
        ' and cut short.
        Execute("INSERT INTO TPA (TP_CODE, TPC_NAME) VALUES ('STP1', 'MEDASSIST TPA'), ('STP2', 'ABC')")
        Execute("INSERT INTO INSURANCE_COMPANY (IN_CODE, INC_DESC, TP_CODE) VALUES ('SIN1', 'NATIONAL INSURANCE', 'STP1'), ('SIN2', 'XYZ', 'STP2')")
        Execute("INSERT INTO POLICY (PO_CODE, POC_NAME, IN_CODE) VALUES ('SPO1', 'GOLD PLAN', 'SIN1')")
        ' Both doctors sit under hospital code 01, the code the shared client signs in with.
        Execute("INSERT INTO DOCTOR (DO_CODE, DOC_NAME, HO_CODE) VALUES ('SDO1', 'DR HOUSE', '01'), ('SDO2', 'DR WHO', '01')")
    End Sub

    ''' <summary>
    ''' Inserts one INS_SURGERYREQ row by column position; by default it names TPA STP2, insurer
    ''' SIN2, doctor SDO2 and surgery APPENDIX, with the booking date today.
    ''' </summary>
    Private Shared Sub AddSurgery(ByVal slno As Integer, ByVal status As String, ByVal ptNo As String,
                                  Optional ByVal booked As Date? = Nothing, Optional ByVal tpa As String = "STP2",
                                  Optional ByVal ins As String = "SIN2", Optional ByVal doc As String = "SDO2",
                                  Optional ByVal surgery As String = "APPENDIX", Optional ByVal ptype As String = Nothing,
                                  Optional ByVal reqType As String = Nothing, Optional ByVal askTo As String = Nothing,
                                  Optional ByVal claimFile As String = Nothing, Optional ByVal apprFile As String = Nothing)
        ' The ward is fixed, @p7 is always two days after today and @p8 is the booking date, which
        ' the date filters test; the optional text columns go in as null when not given.
        Execute("INSERT INTO INS_SURGERYREQ VALUES (@p0, @p1, @p2, @p3, @p4, @p5, 'WARD A', @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13)",
                slno, ptNo, tpa, ins, doc, surgery, ptype, Today.AddDays(2), If(booked, Today), status, reqType, askTo, claimFile, apprFile)
    End Sub

    ''' <summary>
    ''' Inserts one INS_PREAPPROVAL row by position with doctor SDO1, bed B12 and fixed texts ap1
    ''' and ex1 and fixed amounts 300 and 250.
    ''' </summary>
    Private Shared Sub AddPreRequest(ByVal slno As Integer, ByVal status As String, ByVal ptNo As String,
                                     Optional ByVal requested As Date? = Nothing, Optional ByVal tpa As String = "STP2",
                                     Optional ByVal ins As String = "SIN2", Optional ByVal policy As String = Nothing,
                                     Optional ByVal policyNo As String = Nothing, Optional ByVal ptype As String = Nothing,
                                     Optional ByVal amount As Decimal = 200D, Optional ByVal approved As Decimal? = Nothing,
                                     Optional ByVal askTo As String = Nothing, Optional ByVal extended As Boolean = False,
                                     Optional ByVal remarks As String = Nothing)
        ' The approval date is today only when an approved amount is given, and both extension
        ' dates are today only when extended is true. CObj makes each If yield a boxed Date or a
        ' null Object; without it the result type would be Date and Nothing would become the
        ' default date instead of null.
        Execute("INSERT INTO INS_PREAPPROVAL VALUES (@p0, @p1, @p2, @p3, @p4, @p5, 'SDO1', 'B12', @p6, 3, @p7, @p8, @p9, @p10," &
                " @p11, 'ap1', @p12, 2, @p13, 300, @p14, 'ex1', 250, @p15)",
                slno, ptNo, tpa, ins, policy, policyNo, ptype, If(requested, Today), amount, status, askTo,
                If(approved.HasValue, CObj(Today), Nothing), approved, If(extended, CObj(Today), Nothing), If(extended, CObj(Today), Nothing), remarks)
    End Sub

    ''' <summary>
    ''' One value per row shown, in order: e.g. the data-screen letters or the data-Slno keys.
    ''' </summary>
    Private Shared Function Values(ByVal html As String, ByVal pattern As String) As String
        ' Joins the first group of each match with commas in document order, so one string checks
        ' the whole row order; no match gives the empty string.
        Return String.Join(",", Regex.Matches(html, pattern).Select(Function(m) m.Groups(1).Value))
    End Function

    ''' <summary>
    ''' The two lists of a response: the part before the marker of the second list, and the rest.
    ''' </summary>
    Private Shared Function Split(ByVal html As String, ByVal secondList As String) As String()
        ' Splits at the first occurrence of the marker, which stays at the head of the second
        ' part; the assertion fails with the whole answer rather than with a Substring error.
        Dim i As Integer = html.IndexOf(secondList)
        Assert.True(i >= 0, "no second list in: " & html)
        Return {html.Substring(0, i), html.Substring(i)}
    End Function

    ''' <summary>
    ''' The number of cells in each table row of html, header rows included, e.g. "23,23".
    ''' </summary>
    Private Shared Function CellsPerRow(ByVal html As String) As String
        ' Splitting on "<tr" and skipping the leading piece leaves one piece per row; requiring a
        ' space or ">" after "<td" or "<th" keeps tags such as <tr>, <table> and <tbody> out of
        ' the count.
        Return String.Join(",", html.Split({"<tr"}, StringSplitOptions.None).Skip(1).Select(Function(row) Regex.Matches(row, "<t[dh][ >]").Count))
    End Function

    Private Shared Function Counts(ByVal html As String) As String
        ' Each summary badge yields "code'>number", and the replace turns it into "code=number",
        ' e.g. page_code='PS'>1< becomes PS=1.
        Return Values(html, "class='SummaryCount' page_code='(\w+'>\d+)<").Replace("'>", "=")
    End Function

    <Fact>
    Public Sub PSRequestSurListsPendingAndSentRequestsWithTheirSummary()
        Reset()
        ' Row 1 takes the long master names to test truncation, type vi for the VIP icon, request
        ' type S and a claim file.
        AddSurgery(1, "P", "0000000701", tpa:="STP1", ins:="SIN1", doc:="SDO1", surgery:="KNEE REPLACEMENT SURGERY LEFT",
                   ptype:="vi", reqType:="S", claimFile:="claim.pdf")
        AddSurgery(2, "I", "0000000702", askTo:="N")
        AddSurgery(3, "E", "0000000702")
        AddSurgery(4, "S", "0000000701")
        AddSurgery(5, "A", "0000000701", apprFile:="appr.pdf")
        AddSurgery(6, "R", "0000000702")
        AddSurgery(7, "Q", "0000000702", askTo:="D")
        AddSurgery(8, "D", "0000000702")
        AddSurgery(9, "W", "0000000702")

        Dim html As String = GetPage("ReqType=PSRequestSUR&Status=ALL&FilterBy=ALL&FDate=" & Dmy(Today) & "&TDate=" & Dmy(Today))
        Dim lists As String() = Split(html, "<h1>Surgery List")
        Assert.Equal("P,I,E", Values(lists(0), "data-screen='(\w)'"))
        Assert.Equal("S,A,R,Q,D,W", Values(lists(1), "data-screen='(\w)'"))
        ' Each status badge counts one and TS counts all nine rows.
        Assert.Equal("PS=1,SS=1,AS=1,RS=1,QS=1,DS=1,WS=1,IS=1,ES=1,TS=9", Counts(html))

        ' Pending row 1: photo, names cut, dates as text, request type, VIP and claim form.
        Assert.Contains(Photo701, lists(0))
        Assert.Contains("Mr. john smith", lists(0))
        ' The title keeps the full title-cased name while the cell is cut and given "...": twenty
        ' characters for the surgery, five for the TPA and eight for the insurer.
        Assert.Contains("<td title='Knee Replacement Surgery Left'>Knee Replacement Sur...</td>", lists(0))
        Assert.Contains("<td title='Medassist Tpa'>Medas...</td>", lists(0))
        Assert.Contains("title='National Insurance'>National...</td>", lists(0))
        Assert.Contains("<td>Dr House</td>", lists(0))
        ' The first date cell holds the date two days ahead, followed on the next line by a span;
        ' the booking date stands alone in its own cell.
        Assert.Contains("<td>" & Today.AddDays(2).ToString("dd-MMM-yyyy", CultureInfo.InvariantCulture) & vbLf & "<span", lists(0))
        Assert.Contains("<td>" & Today.ToString("dd-MMM-yyyy", CultureInfo.InvariantCulture) & "</td>", lists(0))
        Assert.Contains("data-ptno='0000000701' data-Slno='1' data-screen='P' Surgery-Reqtype='S'", lists(0))
        Assert.Contains("<img src='../Img/vip.png'", lists(0))
        Assert.Contains("title='Claim Form Attached'", lists(0))
        Assert.Contains("title='Internal Query Asked To'>N</div>", lists(0))

        ' Sent rows: age and gender, the approved-files icon and whom the query is with.
        Assert.Contains("<td><span style='color:orangered;'>40</span>Y  / Male</td>", lists(1))
        Assert.Contains("<td> / Female</td>", lists(1))
        Assert.Contains("title='Approved Files'", lists(1))
        Assert.Contains("title='External Query Asked To'>D</div>", lists(1))
        ' The only VIP row is pending, so no sent row carries the icon.
        Assert.DoesNotContain("vip.png", lists(1))
    End Sub

    <Fact>
    Public Sub PSRequestSurFiltersByTpaInsuranceDoctorPatientAndBookingDate()
        Reset()
        AddSurgery(1, "P", "0000000701", tpa:="STP1", ins:="SIN1", doc:="SDO1")
        AddSurgery(2, "P", "0000000702")
        AddSurgery(3, "S", "0000000701", tpa:="STP1", ins:="SIN1")
        AddSurgery(4, "S", "0000000702", booked:=Today.AddDays(-1), doc:="SDO1")
        AddSurgery(5, "P", "0000000702", booked:=Today.AddDays(-5))

        Dim range As String = "&FDate=" & Dmy(Today) & "&TDate=" & Dmy(Today)
        ' Gives the pending and sent serials joined by "|", e.g. "1,2|3".
        Dim slnos = Function(query As String) As String
                        Dim lists As String() = Split(GetPage("ReqType=PSRequestSUR&Status=All&FilterBy=ALL" & query), "<h1>Surgery List")
                        Return Values(lists(0), "data-Slno='(\d+)'") & "|" & Values(lists(1), "data-Slno='(\d+)'")
                    End Function
        ' With the range set to today only, rows 4 (yesterday) and 5 (five days back) stay out.
        Assert.Equal("1,2|3", slnos(range))
        Assert.Equal("1|3", slnos(range & "&TPA=STP1"))
        ' Rows 4 and 5 also use SIN2, but they fall outside the range.
        Assert.Equal("2|", slnos(range & "&Insurance=SIN2"))
        Assert.Equal("2|3", slnos(range & "&Doctor=SDO2"))
        ' The short number 701 selects the rows of patient 0000000701.
        Assert.Equal("1|3", slnos(range & "&ptno=701"))
        ' Starting the range yesterday brings in row 4, written before row 3, while row 5 stays
        ' out.
        Assert.Equal("1,2|4,3", slnos("&FDate=" & Dmy(Today.AddDays(-1)) & "&TDate=" & Dmy(Today)))
    End Sub

    <Fact>
    Public Sub PSRequestSurWithoutFromDateStartsThePeriodRangeBeforeToday()
        Reset()
        AddSurgery(1, "P", "0000000701", booked:=Today.AddDays(-1))
        AddSurgery(2, "S", "0000000702")
        AddSurgery(3, "P", "0000000702", booked:=Today.AddDays(-3))
        ' With no FDate, the range starts this many days before today: row 1 (yesterday) and row 2
        ' (today) show, row 3 (three days back) does not.
        Execute("UPDATE HOSPITAL SET INC_PERIODRANGE = 1")
        Try
            Dim lists As String() = Split(GetPage("ReqType=PSRequestSUR&Status=All&FilterBy=ALL"), "<h1>Surgery List")
            Assert.Equal("1", Values(lists(0), "data-Slno='(\d+)'"))
            Assert.Equal("2", Values(lists(1), "data-Slno='(\d+)'"))
        Finally
            ' Sets the shared hospital row back to 30 even when an assertion fails, so later tests
            ' see that range.
            Execute("UPDATE HOSPITAL SET INC_PERIODRANGE = 30")
        End Try
    End Sub

    <Fact>
    Public Sub ShortNamesAreWrittenInThePendingSurgeryLists()
        Reset()
        AddSurgery(1, "P", "0000000702")
        AddSurgery(2, "I", "0000000702")
        Dim range As String = "&Status=All&FilterBy=ALL&FDate=" & Dmy(Today) & "&TDate=" & Dmy(Today)
        For Each reqType As String In {"PSRequestSUR", "INS_DashBoardPSRequestSUR"}
            Dim pending As String = Split(GetPage("ReqType=" & reqType & range), "<h1>Surgery List")(0)
            ' Both pending rows use the default short names; both list kinds write them
            ' title-cased and uncut.
            Assert.Equal(2, Regex.Matches(pending, "<td>Appendix</td>").Count)
            Assert.Equal(2, Regex.Matches(pending, "<td>Abc</td>").Count)
            Assert.Equal(2, Regex.Matches(pending, "<td>Xyz</td>").Count)
        Next
    End Sub

    <Fact>
    Public Sub DashBoardPSRequestSurListsPendingAndSentRequestsForTheDoctorGiven()
        Reset()
        AddSurgery(1, "P", "0000000701", doc:="SDO1")
        AddSurgery(2, "E", "0000000702")
        AddSurgery(3, "A", "0000000701", doc:="SDO1")
        AddSurgery(4, "W", "0000000702")
        AddSurgery(5, "S", "0000000702", booked:=Today.AddDays(-1))

        ' Only FDate is sent; row 5, booked yesterday, is left out, and P and E stay pending while
        ' A and W go to the second list.
        Dim html As String = GetPage("ReqType=INS_DashBoardPSRequestSUR&Status=All&FilterBy=ALL&FDate=" & Dmy(Today))
        Dim lists As String() = Split(html, "<h1>Surgery List")
        Assert.Equal("1,2", Values(lists(0), "data-Slno='(\d+)'"))
        Assert.Equal("3,4", Values(lists(1), "data-Slno='(\d+)'"))
        Assert.Contains(Photo701, lists(0))
        Assert.Contains(Photo701, lists(1))
        ' The dashboard writes each row's status as a legend text instead of a screen letter.
        Assert.Contains("<td><div class='Completed RowLegend'>Pending</div></td>", lists(0))
        Assert.Contains(">Int. Query Replied</div></td>", lists(0))
        Assert.Contains("<td><span style='color:orangered;'>40</span>Y  / Male</td>", lists(1))
        Assert.Contains(">Ext. Query Submitted</div></td>", lists(1))

        ' The doctor filter keeps only the SDO1 rows 1 and 3.
        lists = Split(GetPage("ReqType=INS_DashBoardPSRequestSUR&Status=All&FilterBy=ALL&Doctor=SDO1&FDate=" & Dmy(Today)), "<h1>Surgery List")
        Assert.Equal("1", Values(lists(0), "data-Slno='(\d+)'"))
        Assert.Equal("3", Values(lists(1), "data-Slno='(\d+)'"))
    End Sub

    <Fact>
    Public Sub PARequestListsPendingAndProcessedPreRequestsWithTheirSummary()
        Reset()
        AddPreRequest(21, "N", "0000000701", tpa:="STP1", ins:="SIN1", policy:="SPO1", policyNo:="pol-9", ptype:="VV", amount:=1500.5D, extended:=True)
        AddPreRequest(22, "I", "0000000702", ins:=Nothing)
        AddPreRequest(23, "E", "0000000702", askTo:="D")
        AddPreRequest(24, "S", "0000000702", ins:=Nothing)
        AddPreRequest(25, "A", "0000000701", policy:="SPO1", policyNo:="pol-9", approved:=1200D)
        AddPreRequest(26, "R", "0000000702")
        AddPreRequest(27, "Q", "0000000702", askTo:="N")
        AddPreRequest(28, "D", "0000000702")
        AddPreRequest(29, "W", "0000000702")

        Dim html As String = GetPage("ReqType=PARequest&Status=All&FilterBy=ALL&Date=" & Dmy(Today) & "&TDate=" & Dmy(Today))
        Dim lists As String() = Split(html, "<h1>Pre-Approval Requests ")
        Assert.Equal("N,I,E", Values(lists(0), "data-screen='(\w)'"))
        Assert.Equal("S,A,R,Q,D,W", Values(lists(1), "data-screen='(\w)'"))
        ' Three pending rows plus a header with 23 cells each, six processed rows plus a header
        ' with 25 each; equal counts mean no row drops or adds a cell.
        Assert.Equal("23,23,23,23", CellsPerRow(lists(0)))
        Assert.Equal("25,25,25,25,25,25,25", CellsPerRow(lists(1)))
        ' Same summary as the surgery list, with the PRE codes and N in place of P.
        Assert.Equal("NPRE=1,SPRE=1,APRE=1,RPRE=1,QPRE=1,DPRE=1,WPRE=1,IPRE=1,EPRE=1,TPRE=9", Counts(html))

        Assert.Contains(Photo701, lists(0))
        ' The E marker after the name marks the extended row 21.
        Assert.Contains("Mr. john smith" & vbLf & " <span class='UserName span1' >E</span>", lists(0))
        ' This list cuts the TPA name to ten characters, while the insurer stays upper case and
        ' uncut.
        Assert.Contains("<td title='Medassist Tpa'>Medassist ...</td>", lists(0))
        Assert.Contains(">NATIONAL INSURANCE</td>", lists(0))
        Assert.Contains(">Gold Plan" & vbLf & "</td>", lists(0))
        Assert.Contains("<td>POL-9</td>", lists(0))
        ' Amounts are written with two decimals, so 1500.5 shows as 1500.50.
        Assert.Contains("<td style='text-align:right'>1500.50</td>", lists(0))
        Assert.Contains("data-ptno='0000000701'data-ReqNo='21'data-screen='N'", lists(0))
        Assert.Contains("<img src='../Img/vvip.png'", lists(0))
        ' Row 23, asked to D, shows Doctor; row 27, asked to N, shows Nurse in the processed list.
        Assert.Contains("title='Internal Query Replied From' style='background:#FFE87C;width:8px !important'>Doctor</div>", lists(0))

        ' The same policy number is upper case in the pending list and title-cased here.
        Assert.Contains("<td >Pol-9</td>", lists(1))
        Assert.Contains("<td style='text-align:right'>1200.00</td>", lists(1))
        Assert.Contains(">Nurse</div>", lists(1))
        ' Row 21 is the only extended request, and it is pending.
        Assert.DoesNotContain("UserName span1", lists(1))
    End Sub

    <Fact>
    Public Sub DashBoardPreRequestListsPendingAndProcessedPreRequests()
        Reset()
        AddPreRequest(21, "N", "0000000701", policy:="SPO1", policyNo:="pol-9", amount:=1500.5D)
        AddPreRequest(22, "E", "0000000702", ins:=Nothing, extended:=True)
        AddPreRequest(23, "A", "0000000701", approved:=1200D, extended:=True)
        AddPreRequest(24, "W", "0000000702", ins:=Nothing)
        AddPreRequest(25, "S", "0000000702", requested:=Today.AddDays(-1))

        ' Only FDate is sent, so request 25, made yesterday, is left out.
        Dim html As String = GetPage("ReqType=INS_DashBoardPreRequest&Status=All&FilterBy=ALL&FDate=" & Dmy(Today))
        Dim lists As String() = Split(html, "<h1>Pre-Approval Requests</h1>")
        Assert.Equal("21,22", Values(lists(0), "data-ReqNo='(\d+)'"))
        Assert.Equal("23,24", Values(lists(1), "data-ReqNo='(\d+)'"))
        ' A header and two rows each: 21 cells pending, 23 processed.
        Assert.Equal("21,21,21", CellsPerRow(lists(0)))
        Assert.Equal("23,23,23", CellsPerRow(lists(1)))
        Assert.Contains(Photo701, lists(0))
        Assert.Contains(Photo701, lists(1))
        Assert.Contains("<td style='width:5px;text-overflow: ellipsis;max-width: 100px;'>Gold Plan</td>", lists(0))
        Assert.Contains("<td>POL-9</td>", lists(0))
        Assert.Contains("<td style='text-align:right'>1500.50</td>", lists(0))
        Assert.Contains("Mrs. mary jones" & vbLf & " <span class='UserName span1' >E</span>", lists(0))
        Assert.Contains("<td style='text-align:right'>1200.00</td>", lists(1))
        Assert.Contains(">Ext. Query Submitted</div></td>", lists(1))
    End Sub

    <Fact>
    Public Sub PreApprovalListsRequestsWithTheirExtensionAndAttachedFiles()
        Reset()
        AddPreRequest(31, "N", "0000000701", tpa:="STP1", ins:="SIN1", policy:="SPO1", policyNo:="pol-9", amount:=1500.5D, remarks:="first")
        AddPreRequest(32, "A", "0000000702", approved:=180D, extended:=True, remarks:="second")
        ' Both documents point at request 32 by its number as text; the links are built under that
        ' request's patient folder.
        Execute("INSERT INTO INS_DOCUMENT VALUES (9301, '32', 'Preapproval', 'scan.pdf', @p0), (9302, '32', 'Preapproval', 'bill.pdf', @p0)", Today)

        Dim html As String = GetPage("ReqType=PREAPPROVAL&Status=ALL&Fdate=" & Dmy(Today) & "&Tdate=" & Dmy(Today))
        ' The part before the first highlighted row holds request 31, the rest holds request 32.
        Dim rows As String() = Split(html, "<tr style='background-color:lightyellow;'>")
        Assert.Equal("0000000701", Values(rows(0), "<td>(\d{10})</td>"))
        Assert.Equal("0000000702", Values(rows(1), "<td>(\d{10})</td>"))

        Assert.Contains("title='John Smith'>John Smith</td>", rows(0))
        Assert.Contains("title='Medassist Tpa'>Medassist Tpa</td>", rows(0))
        Assert.Contains("title='Gold Plan'>Gold Plan</td>", rows(0))
        Assert.Contains("title='Pol-9'>Pol-9</td>", rows(0))
        Assert.Contains("<td>B12</td>", rows(0))
        Assert.Contains("<td>" & Dmy(Today) & " </td>", rows(0))
        Assert.Contains(">1500.50</td>", rows(0))
        Assert.Contains("title='Pending'>Pending</td>", rows(0))
        ' Request 31 has no documents, so no claim link is written.
        Assert.DoesNotContain("<a id='_a_claim'", rows(0))

        Assert.Contains("title='Approved'>Approved</td>", rows(1))
        Assert.Contains("<td>Extended</td>", rows(1))
        Assert.Contains("<td>Ap1</td>", rows(1))
        Assert.Contains("<td>Ex1</td>", rows(1))
        ' The approved 180 comes first, then the fixed 300 and 250 from AddPreRequest.
        Assert.Equal(">180.00<,>300.00<,>250.00<", Values(rows(1), "(>(?:180|300|250)\.00<)"))
        ' Request, approval and the two extension dates are all today, giving four date cells.
        Assert.Equal(4, Regex.Matches(rows(1), "<td>" & Dmy(Today) & " </td>").Count)
        Assert.Contains("href='http://127.0.0.1:8080/Images/PatientDocs/0000000702/PreApprovalRequest/scan.pdf'", rows(1))
        Assert.Contains("href='http://127.0.0.1:8080/Images/PatientDocs/0000000702/PreApprovalRequest/bill.pdf'", rows(1))
    End Sub

    <Fact>
    Public Sub PreApprovalFiltersByStatusInsuranceTpaPatientAndRequestDate()
        Reset()
        AddPreRequest(31, "N", "0000000701", tpa:="STP1", ins:="SIN1")
        AddPreRequest(32, "A", "0000000702")
        AddPreRequest(33, "A", "0000000701", requested:=Today.AddDays(-3))

        Dim range As String = "&Fdate=" & Dmy(Today) & "&Tdate=" & Dmy(Today)
        Dim patients = Function(query As String) Values(GetPage("ReqType=PREAPPROVAL" & query), "<td>(\d{10})</td>")
        Assert.Equal("0000000701,0000000702", patients(range & "&Status=ALL"))
        ' Request 33 is also A, but it falls outside today's range.
        Assert.Equal("0000000702", patients(range & "&Status=A"))
        Assert.Equal("0000000701", patients(range & "&InsCmpny=SIN1"))
        Assert.Equal("0000000702", patients(range & "&tpa=STP2"))
        Assert.Equal("0000000702", patients(range & "&ptno=0000000702"))
        ' Starting three days back adds request 33, so patient 701 appears twice.
        Assert.Equal("0000000701,0000000701,0000000702", patients("&Fdate=" & Dmy(Today.AddDays(-3)) & "&Tdate=" & Dmy(Today)))
    End Sub

    <Fact>
    Public Sub ListsWithoutRowsAnswerWithTheirPlaceholders()
        Reset()
        Dim range As String = "&Status=All&FilterBy=ALL&FDate=" & Dmy(Today) & "&TDate=" & Dmy(Today)

        Dim html As String = GetPage("ReqType=PSRequestSUR" & range)
        Assert.Contains("No Pending Surgery Requests !", html)
        ' With no rows, the second list's text has a double space and TS shows 0.
        Assert.Contains("No  Surgery Requests !", html)
        Assert.Contains("page_code='TS'>0<", html)

        html = GetPage("ReqType=INS_DashBoardPSRequestSUR" & range)
        Assert.Contains("No Pending Surgery Requests !", html)
        Assert.Contains("No  Surgery Requests !", html)

        ' PARequest takes its from-date as Date, not FDate, so the query is rewritten.
        html = GetPage("ReqType=PARequest" & range.Replace("FDate", "Date"))
        Assert.Contains("No Pending Pre-Approval Requests !", html)
        Assert.Contains("No  Pre-Approval Requests !", html)
        Assert.Contains("page_code='TPRE'>0<", html)

        html = GetPage("ReqType=INS_DashBoardPreRequest" & range)
        Assert.Contains("No Pending Pre-Approval Requests !", html)
        Assert.Contains("No  Pre-Approval Requests !", html)

        html = GetPage("ReqType=PREAPPROVAL&Status=ALL&Fdate=" & Dmy(Today) & "&Tdate=" & Dmy(Today))
        ' PREAPPROVAL writes no placeholder text, only an empty table body.
        Assert.Matches("<tbody>\s*</tbody>", html)
    End Sub

End Class
