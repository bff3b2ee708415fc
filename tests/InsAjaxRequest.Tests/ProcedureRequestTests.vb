''' <summary>
''' The procedure request lists: PSRequestPRO (dashboard and Insprereq), ApproedReqPRO,
''' INS_DashBoardPSRequestPRO and the Dashboard chart.
''' </summary>
Public Class ProcedureRequestTests

    ''' <summary>
    ''' The range covers one whole month in day/month/year order. Every request that
    ''' AddRequestsInEveryStatus adds falls inside it, except PROLD, which is dated the day before
    ''' its first day.
    ''' </summary>
    Private Const Range As String = "FDate=01/11/2026&TDate=30/11/2026"

    ''' <summary>
    ''' Empties the procedure tables and puts in two patients, two TPAs, two insurers and two doctors.
    ''' </summary>
    Private Shared Sub ResetRows()
        ' Every procedure line and request is deleted, not just this class's rows, so the counts
        ' the tests assert see only the rows each test adds itself.
        Execute("DELETE FROM INS_PROCEDURE_LINE")
        Execute("DELETE FROM INS_PROCEDURE_REQUEST")
        ' Clears both rows that the Insprereq test inserts. Row 7001 has the Procedure type, but
        ' row 7002 has another type, so it is removed by its number.
        Execute("DELETE FROM INS_DOCUMENT WHERE IDC_DOCTYPE = 'Procedure' OR IDN_SLNO = 7002")
        Execute("DELETE FROM PATIENT WHERE PT_NO IN ('0000000701', '0000000702')")
        ' The birth date is thirty years and three days before today, so ApproedReqPRO shows an
        ' age of 30 whatever day the tests run. Only this patient has a photo file, so photo
        ' markup is asserted for patient 701 alone.
        Execute("INSERT INTO PATIENT VALUES ('0000000701', 'Mr.', 'ali hassan', 'M', @p0, NULL, 'p701.jpg')", Date.Today.AddYears(-30).AddDays(-3))
        ' The second patient has no birth date and no photo, and the title is stored without a
        ' dot; PSRequestPRO is expected to print it with one.
        Execute("INSERT INTO PATIENT VALUES ('0000000702', 'Mrs', 'sara khan', 'F', NULL, NULL, NULL)")
        Execute("DELETE FROM TPA WHERE TP_CODE IN ('PRT1', 'PRT2')")
        ' Names are stored in lower case; the pages are expected to show them in title case, for
        ' example "Gulf Tpa".
        Execute("INSERT INTO TPA (TP_CODE, TPC_NAME) VALUES ('PRT1', 'gulf tpa'), ('PRT2', 'other tpa')")
        Execute("DELETE FROM INSURANCE_COMPANY WHERE IN_CODE IN ('PRI1', 'PRI2')")
        ' Each insurer points to the TPA with the same number, PRI1 to PRT1 and PRI2 to PRT2.
        Execute("INSERT INTO INSURANCE_COMPANY (IN_CODE, INC_DESC, TP_CODE) VALUES ('PRI1', 'oman insurance', 'PRT1'), ('PRI2', 'other insurance', 'PRT2')")
        Execute("DELETE FROM DOCTOR WHERE DO_CODE IN ('PRD1', 'PRD2')")
        Execute("INSERT INTO DOCTOR (DO_CODE, DOC_NAME, HO_CODE) VALUES ('PRD1', 'dr salim', '01'), ('PRD2', 'dr other', '01')")
    End Sub

    ''' <summary>
    ''' The status goes into INC_CLOSE. Optional dates and texts left as Nothing reach the insert as
    ''' DBNull, because If(x, DBNull.Value) yields its second value when x is Nothing. Defaults are
    ''' the first TPA, insurer and doctor, so a filter drops only rows that override one of them.
    ''' The policy number is built from the serial, so "PRN" gets "POL-PRN", and every request is an
    ''' outpatient one.
    ''' </summary>
    Private Shared Sub AddRequest(slno As String, ptNo As String, status As String, reqDate As Date,
                                  Optional sendDate As Object = Nothing, Optional compDate As Object = Nothing,
                                  Optional tpa As String = "PRT1", Optional insurance As String = "PRI1", Optional doctor As String = "PRD1",
                                  Optional priority As String = Nothing, Optional askTo As String = Nothing)
        Execute("INSERT INTO INS_PROCEDURE_REQUEST (INC_SLNO, PT_NO, INS_DATE, INS_SENDDATE, INS_COMPDATE, TP_CODE, IN_CODE, DO_CODE," &
                " INS_POLICYNO, INS_IPOP, INC_CLOSE, INS_PRIORITY, IQC_QUERYASKTO) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, 'op', @p9, @p10, @p11)",
                slno, ptNo, reqDate, If(sendDate, DBNull.Value), If(compDate, DBNull.Value), tpa, insurance, doctor,
                "POL-" & slno, status, If(priority, DBNull.Value), If(askTo, DBNull.Value))
    End Sub

    ''' <summary>
    ''' The mark is the per-line approval mark the tests vary (Y, N, R or X). Unless given, the rate
    ''' is 100, the discount 0 and the quantity 1.
    ''' </summary>
    Private Shared Sub AddLine(lineNo As Integer, slno As String, name As String, mark As String, Optional rate As Decimal = 100D,
                               Optional discount As Decimal = 0D, Optional qty As Integer = 1)
        Execute("INSERT INTO INS_PROCEDURE_LINE (PRN_SLNO, INC_SLNO, PDC_DESC, PRN_QTY, SCN_OPRATE, SCN_DISCOUNTPER, INS_MARK) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)",
                lineNo, slno, name, qty, rate, discount, mark)
    End Sub

    ''' <summary>
    ''' The text of html from the first "from" to the next "upTo" after it (to the end if absent).
    ''' </summary>
    Private Shared Function Part(html As String, from As String, upTo As String) As String
        ' The assertion makes a missing section fail with the marker's text instead of an
        ' out-of-range error from Substring.
        Dim i As Integer = html.IndexOf(from)
        Assert.True(i >= 0, "missing " & from)
        ' The search for the end starts after the start marker, so an end marker that also occurs
        ' inside the start text is not found at the start. The result keeps the start marker and
        ' leaves the end marker out.
        Dim j As Integer = html.IndexOf(upTo, i + from.Length)
        Return If(j < 0, html.Substring(i), html.Substring(i, j - i))
    End Function

    ''' <summary>
    ''' The page's answer with its line ends as line feeds.
    ''' </summary>
    Private Shared Function Page(query As String) As String
        ' Normalising CRLF to LF lets the expected strings, built with vbLf, match whichever line
        ' ends the page writes.
        Return GetPage(query).Replace(vbCrLf, vbLf)
    End Function

    Private Shared Function Count(html As String, text As String) As Integer
        ' Counts non-overlapping occurrences from the length lost when they are removed. For
        ' example, three copies of the 13-character "class='PLink'" shorten the text by 39, and 39
        ' \ 13 gives 3. An empty text would divide by zero; every caller passes a non-empty one.
        Return (html.Length - html.Replace(text, "").Length) \ text.Length
    End Function

    ''' <summary>
    ''' One request in each pending (N, I, E) and sent (S, Q, D, W, R, Y) status, and one outside the range.
    ''' </summary>
    Private Shared Sub AddRequestsInEveryStatus()
        Dim codes As String = "NIESQDWRY"
        For i As Integer = 0 To codes.Length - 1
            Dim code As String = codes(i).ToString()
            Dim isSent As Boolean = "SQDWRY".Contains(code)
            AddRequest("PR" & code, If(i Mod 2 = 0, "0000000701", "0000000702"), code, New Date(2026, 11, 1 + i),
                       sendDate:=If(isSent, CObj(New Date(2026, 11, 21 + i)), Nothing), askTo:=If("QDIE".Contains(code), "D", Nothing))
        Next
        ' Only the S and Y requests get lines, one with an N mark and one with a Y mark; the sent
        ' list reads their status from these lines.
        AddLine(1, "PRS", "ct scan", "N")
        AddLine(2, "PRY", "ecg", "Y")
        AddRequest("PROLD", "0000000701", "N", New Date(2026, 10, 31))
    End Sub

    <Fact>
    Public Sub PSRequestPROListsPendingAndSentRequestsWithTheirLegendsAndCounts()
        ResetRows()
        AddRequestsInEveryStatus()
        ' A second N request on the range's last day, with priority H, brings the pending list to
        ' four rows and the N count to 2. Being the latest, it must come after PRE.
        AddRequest("PRN2", "0000000702", "N", New Date(2026, 11, 30), priority:="H")

        ' Status=All with FilterBy=ALL asks for both the pending and the sent list.
        Dim html As String = Page("ReqType=PSRequestPRO&" & Range & "&Status=All&FilterBy=ALL")
        ' The pending section ends where the sent table starts, and the sent section ends at the
        ' summary panel, so each count sees one list only.
        Dim pending As String = Part(html, "id='tblOpWaiting'", "id='tblFBCompleted'")
        Dim sent As String = Part(html, "id='tblFBCompleted'", "id='DivRightSummary'")

        ' Pending: N, I and E in request-date order, with names, dates and legends.
        Assert.Equal(4, Count(pending, "class='PLink'"))
        ' Comparing positions checks that pending rows are ordered by request date, earliest
        ' first.
        Assert.True(pending.IndexOf("data-Slno='PRN'") < pending.IndexOf("data-Slno='PRI'"))
        Assert.True(pending.IndexOf("data-Slno='PRE'") < pending.IndexOf("data-Slno='PRN2'"))
        Assert.Contains("<img src='http://127.0.0.1:8080/Images/PatientPhoto/p701.jpg' style='width:20px;vertical-align: bottom;' id='imgPatient'/>" & vbLf & "Mr. ali hassan", pending)
        Assert.Contains("Mrs. sara khan", pending)
        Assert.Contains("title='Gulf Tpa'>Gulf Tpa</td>", pending)
        Assert.Contains("title='Oman Insurance'>Oman Insurance</td>", pending)
        Assert.Contains("title='Dr Salim'>Dr Salim</td>", pending)
        Assert.Contains("<td>POL-PRN</td>", pending)
        Assert.Contains("<td>01-Nov-2026</td>", pending)
        ' PRN2's row shows its request date, a spacer cell and the priority code H written out as
        ' High.
        Assert.Contains("<td>30-Nov-2026</td>" & vbLf & "<td style='width:5px'></td>" & vbLf & "<td>High</td>", pending)
        Assert.Contains(">Pending</div>", pending)
        Assert.Contains(">Int. Query Asked</div>", pending)
        Assert.Contains(">Int. Query Replied</div>", pending)
        Assert.Contains("title='Internal Query Asked To' style='background:#FFE87C;width:8px !important'>Doctor</div>", pending)
        Assert.DoesNotContain("PROLD", html)

        ' Sent: S, Q, D, W, R and Y with their sent dates; S and Y get their status from the lines.
        Assert.Equal(6, Count(sent, "class='PLink'"))
        ' data-screen carries each request's raw status code next to its serial.
        For Each code As String In {"S", "Q", "D", "W", "R", "Y"}
            Assert.Contains("data-Slno='PR" & code & "' data-screen='" & code & "'", sent)
        Next
        ' PRS's row shows request day 4, then a spacer cell, then sent day 24.
        Assert.Contains("<td>04-Nov-2026</td>" & vbLf & "<td style='width:5px'></td>" & vbLf & "<td>24-Nov-2026</td>", sent)
        Assert.Contains("<div title='Sent' class='Consulted RowLegend'>Sent</div>", sent)
        Assert.Contains(">Completed(F)</div>", sent)
        Assert.Contains(">Ext. Query Asked</div>", sent)
        Assert.Contains(">Ext. Query Replied</div>", sent)
        Assert.Contains(">Ext. Query Submitted</div>", sent)
        Assert.Contains(">Rejected</div>", sent)

        ' Summary: N 2, I 1, E 1 from the pending list; S, Q, D, W, Y 1 each from the sent list; R in none.
        Assert.Contains("page_code='NP'  style='cursor:pointer;' >2</div>", html)
        For Each code As String In {"IP", "EP", "SP", "QP", "DP", "WP", "YP"}
            Assert.Contains("page_code='" & code & "'  style='cursor:pointer;'>1</div>", html)
        Next
        ' The total is 2 + 1 + 1 (N, I, E) plus one each for S, Q, D, W and Y, giving 9; R adds
        ' nothing.
        Assert.Contains("page_code='TP'  style='cursor:pointer;'>9</div>", html)
    End Sub

    <Fact>
    Public Sub PSRequestPROFilterByShowsOneListAndStatusButCountsAll()
        ResetRows()
        AddRequestsInEveryStatus()

        ' Without a Status the pending list is asked for with "P" alone.
        Dim html As String = Page("ReqType=PSRequestPRO&" & Range & "&FilterBy=IP")
        Assert.Contains("<div id='DivOutPatListPending' name='PP' style='height:92% !important;' >", html)
        Assert.Equal(1, Count(html, "class='PLink'"))
        Assert.Contains("data-Slno='PRI'", html)
        Assert.DoesNotContain("id='tblFBCompleted'", html)
        ' The summary still counts the sent list, although that list is not drawn.
        Assert.Contains("page_code='SP'  style='cursor:pointer;'>1</div>", html)

        ' A sent filter (WP) draws only the sent list and leaves out the pending table.
        html = Page("ReqType=PSRequestPRO&" & Range & "&Status=All&FilterBy=WP")
        Assert.DoesNotContain("id='tblOpWaiting'", html)
        Assert.Equal(1, Count(html, "class='PLink'"))
        Assert.Contains("data-Slno='PRW'", html)
        ' N counts 1 here because this test adds no PRN2.
        Assert.Contains("page_code='NP'  style='cursor:pointer;' >1</div>", html)

        ' Filtered to a status with no request: each list says so.
        Execute("DELETE FROM INS_PROCEDURE_REQUEST WHERE INC_CLOSE IN ('E', 'D')")
        Assert.Contains("No Pending Procedure Requests !", Page("ReqType=PSRequestPRO&" & Range & "&Status=All&FilterBy=EP"))
        ' The sent list's empty message has two spaces, matched as the page writes it.
        Assert.Contains("No  Procedure Requests !", Page("ReqType=PSRequestPRO&" & Range & "&Status=All&FilterBy=DP"))
    End Sub

    <Fact>
    Public Sub SentStatusOfSentAndCompletedRequestsComesFromTheirProcedureLines()
        ResetRows()
        ' PRFULL has only Y lines, so its status is expected as Completed(F).
        AddRequest("PRFULL", "0000000701", "Y", New Date(2026, 11, 2), New Date(2026, 11, 3))
        AddLine(1, "PRFULL", "a", "Y")
        AddLine(2, "PRFULL", "b", "Y")
        ' Y, N and R lines under a sent request give "Partialy Approved".
        AddRequest("PRPART", "0000000701", "S", New Date(2026, 11, 3), New Date(2026, 11, 4))
        AddLine(3, "PRPART", "a", "Y")
        AddLine(4, "PRPART", "b", "N")
        AddLine(5, "PRPART", "c", "R")
        ' Y and R lines with an X line are expected as Completed(R), so the X line does not change
        ' the result.
        AddRequest("PRREJ", "0000000702", "Y", New Date(2026, 11, 4), New Date(2026, 11, 5))
        AddLine(6, "PRREJ", "a", "Y")
        AddLine(7, "PRREJ", "b", "R")
        AddLine(8, "PRREJ", "c", "X")
        ' A sent request with only N lines stays "Sent".
        AddRequest("PRWAIT", "0000000702", "S", New Date(2026, 11, 5), New Date(2026, 11, 6))
        AddLine(9, "PRWAIT", "a", "N")
        AddLine(10, "PRWAIT", "b", "N")

        Dim sent As String = Part(Page("ReqType=PSRequestPRO&" & Range & "&Status=All&FilterBy=ALL"), "id='tblFBCompleted'", "id='DivRightSummary'")
        ' Splitting at "<tr>" gives six pieces for four requests, so the requests' rows are pieces
        ' 2 to 5, in request-date order.
        Dim rows As String() = sent.Split({"<tr>"}, StringSplitOptions.None)
        Assert.Equal(6, rows.Length)
        Assert.Contains(">Completed(F)</div>", rows(2))
        Assert.Contains(">Partialy Approved</div>", rows(3))
        Assert.Contains(">Completed(R)</div>", rows(4))
        Assert.Contains(">Sent</div>", rows(5))
    End Sub

    <Fact>
    Public Sub PSRequestPROFiltersByTpaInsuranceDoctorAndPatient()
        ResetRows()
        AddRequest("PRA", "0000000701", "N", New Date(2026, 11, 2))
        ' PRB keeps insurer PRI1, whose TPA is PRT1, but its own TPA is PRT2. The TPA filter
        ' dropping it shows that the filter reads the request's own TPA.
        AddRequest("PRB", "0000000702", "N", New Date(2026, 11, 3), tpa:="PRT2")
        AddRequest("PRC", "0000000701", "S", New Date(2026, 11, 4), New Date(2026, 11, 5), insurance:="PRI2")
        AddRequest("PRD", "0000000702", "Q", New Date(2026, 11, 5), New Date(2026, 11, 6), doctor:="PRD2")
        Dim query As String = "ReqType=PSRequestPRO&" & Range & "&Status=All&FilterBy=ALL"

        ' ALL and empty values apply no filter, so all four requests are listed.
        Assert.Equal(4, Count(Page(query & "&TPA=ALL&Insurance=&Doctor=ALL&ptno="), "class='PLink'"))
        Dim html As String = Page(query & "&TPA=PRT1")
        Assert.Equal(3, Count(html, "class='PLink'"))
        Assert.DoesNotContain("'PRB'", html)
        html = Page(query & "&Insurance=PRI2")
        Assert.Equal(1, Count(html, "class='PLink'"))
        Assert.Contains("data-Slno='PRC'", html)
        html = Page(query & "&Doctor=PRD2")
        Assert.Equal(1, Count(html, "class='PLink'"))
        Assert.Contains("data-Slno='PRD'", html)
        ' The patient number is padded to ten digits before it filters.
        html = Page(query & "&ptno=702")
        ' "702" becomes "0000000702", which matches PRB and PRD.
        Assert.Equal(2, Count(html, "class='PLink'"))
        Assert.Contains("data-Slno='PRB'", html)
        Assert.Contains("data-Slno='PRD'", html)
    End Sub

    <Fact>
    Public Sub PSRequestPROWithoutFDateStartsThePeriodRangeBeforeToday()
        ResetRows()
        ' Dates are relative to today, so this test needs no FDate.
        AddRequest("PRTODAY", "0000000701", "N", Date.Today)
        AddRequest("PRDAY1", "0000000701", "I", Date.Today.AddDays(-1))
        AddRequest("PRDAY2", "0000000702", "N", Date.Today.AddDays(-2))
        ' With a one-day period range, the window runs from yesterday to today, and PRDAY2, two
        ' days back, falls outside it.
        Execute("UPDATE HOSPITAL SET INC_PERIODRANGE = 1")
        ' Finally sets the period range back to 30 even when an assertion fails, so later tests
        ' see that value.
        Try
            Dim html As String = Page("ReqType=PSRequestPRO&Status=All&FilterBy=ALL")
            Assert.Equal(2, Count(html, "class='PLink'"))
            Assert.Contains("data-Slno='PRDAY1'", html)
            Assert.Contains("data-Slno='PRTODAY'", html)
        Finally
            Execute("UPDATE HOSPITAL SET INC_PERIODRANGE = 30")
        End Try
    End Sub

    <Fact>
    Public Sub InsprereqListsEachRequestWithItsProcedureLinesAndApprovalFiles()
        ResetRows()
        AddRequest("PRA", "0000000701", "S", New Date(2026, 11, 2), New Date(2026, 11, 3))
        AddLine(1, "PRA", "knee xray", "Y", 200D, 10D, 2)
        AddLine(2, "PRA", "mri scan", "N")
        Execute("UPDATE INS_PROCEDURE_LINE SET INS_APPDATE = @p0, INS_APPCODE = 'APP7', INS_EXPDATE = @p1, INS_REMARKS = 'as asked' WHERE PRN_SLNO = 1",
                New Date(2026, 11, 4), New Date(2026, 12, 4))
        Execute("INSERT INTO INS_DOCUMENT VALUES (7001, 'PRA', 'Procedure', 'approval.pdf', @p0), (7002, 'PRA', 'Preapproval', 'other.pdf', @p0)", New Date(2026, 11, 4))
        AddRequest("PRB", "0000000702", "W", New Date(2026, 11, 5), New Date(2026, 11, 6), tpa:="PRT2")
        AddLine(3, "PRB", "ct scan", "N", 300D)
        ' A request without lines adds no row, so the body holds three line rows and no serial 3.
        AddRequest("PRNOLINES", "0000000702", "N", New Date(2026, 11, 6))

        Dim html As String = Page("ReqType=PSRequestPRO&" & Range & "&Status=All&page=Insprereq&ptno=")
        Dim body As String = Part(html, "<tbody>", "</tbody>")
        Assert.Equal(3, Count(body, "<tr>"))
        ' The serial counts requests, not lines, and the policy number is shown in title case.
        Assert.Contains("<td style='width:2%;text-align:center'>1</td>" & vbLf & "      <td style='width:5%;'>Pol-Pra</td>" & vbLf & "      <td style='width:5%;'>0000000701</td>", body)
        Assert.Contains("title='Ali Hassan'>Ali Hassan", body)
        ' Y and N lines give PRA "Partialy Approved". The title lists what the status cell can
        ' say.
        Assert.Contains("<td style='width:5%;'> 02-Nov-2026</td>" & vbLf & "<td style='width:5%;text-align:left;' title='Partialy Approved/Pending/Rejected'> Partialy Approved </td>", body)
        Assert.Contains("title='Knee Xray'>Knee Xray</td>" & vbLf & "      <td style='width:5%;'>2</td>" & vbLf & "      <td style='width:5%;text-align:right;'>200.00</td>" & vbLf &
                        "      <td style='width:5%;text-align:right; padding-right: 2%;'>10.00</td>" & vbLf & "      <td style='width:5%;text-align:right; padding-right: 2%;'>360.00</td>" & vbLf &
                        "      <td style='width:5%;text-align:left; padding-right: 2%;'>Approved</td>" & vbLf & "      <td style='width:5%;text-align:left; padding-right: 2%;'>04-Nov-2026</td>" & vbLf &
                        "      <td style='width:5%;text-align:left; padding-right: 2%;'>App7</td>" & vbLf & "      <td style='width:5%;text-align:left; padding-right: 2%;'>04-Dec-2026</td>", body)
        Assert.Contains("title='As Asked'>As Asked</td>", body)
        Assert.Contains("href='http://127.0.0.1:8080/Images/PatientDocs/0000000701/ProcedureRequest/approval.pdf'", body)
        Assert.DoesNotContain("other.pdf", body)
        Assert.Contains("title='Mri Scan'>Mri Scan</td>", body)
        Assert.Contains("<td style='width:2%;text-align:center'>2</td>", body)
        Assert.Contains("<td style='width:5%;'>Other Tpa</td>", body)
        Assert.Contains("> Ext. Query Submitted </td>", body)
        Assert.Contains("title='Ct Scan'>Ct Scan</td>", body)
        Assert.DoesNotContain("<td style='width:2%;text-align:center'>3</td>", body)
    End Sub

    <Fact>
    Public Sub InsprereqStatusKeepsTheLinesWithThoseMarks()
        ResetRows()
        ' Y, R and X lines under one completed request.
        AddRequest("PRA", "0000000701", "Y", New Date(2026, 11, 2), New Date(2026, 11, 3))
        AddLine(1, "PRA", "knee xray", "Y")
        AddLine(2, "PRA", "mri scan", "R")
        AddLine(3, "PRA", "x ray", "X")
        AddRequest("PRB", "0000000702", "S", New Date(2026, 11, 5), New Date(2026, 11, 6))
        AddLine(4, "PRB", "ct scan", "N")

        ' Status=Y keeps only lines marked Y, so only the knee line is listed, although its
        ' request has other lines.
        Dim body As String = Part(Page("ReqType=PSRequestPRO&" & Range & "&Status=Y&page=Insprereq"), "<tbody>", "</tbody>")
        Assert.Equal(1, Count(body, "<tr>"))
        Assert.Contains("Knee Xray", body)
        ' The request's status reads only the Y, N and R marks: Y with R is Completed(R).
        Assert.Contains("> Completed(R) </td>", body)

        ' A comma list keeps the lines with any of those marks: the R line from PRA and the N line
        ' from PRB.
        body = Part(Page("ReqType=PSRequestPRO&" & Range & "&Status=N,R&page=Insprereq"), "<tbody>", "</tbody>")
        Assert.Equal(2, Count(body, "<tr>"))
        Assert.Contains("Mri Scan", body)
        Assert.Contains("Ct Scan", body)
        Assert.DoesNotContain("Knee Xray", body)

        body = Part(Page("ReqType=PSRequestPRO&" & Range & "&Status=All&page=Insprereq"), "<tbody>", "</tbody>")
        ' The X mark is shown as Not Required.
        Assert.Contains(">Not Required</td>", body)
    End Sub

    <Fact>
    Public Sub ApproedReqPROListsTheRequestsCompletedInTheRange()
        ResetRows()
        ' This list selects by completion date, the third date. PRA and PRB are completed on days
        ' 10 and 12, inside the range, although they were requested the month before. PRA's
        ' priority L is shown as Low.
        AddRequest("PRA", "0000000701", "Y", New Date(2026, 10, 1), New Date(2026, 10, 2), New Date(2026, 11, 10), priority:="L")
        AddRequest("PRB", "0000000702", "Y", New Date(2026, 10, 3), New Date(2026, 10, 4), New Date(2026, 11, 12))
        AddRequest("PRLATE", "0000000702", "Y", New Date(2026, 11, 10), New Date(2026, 11, 11), New Date(2026, 11, 13))
        AddRequest("PRSENT", "0000000701", "S", New Date(2026, 11, 11), New Date(2026, 11, 11))
        ' A claim form on PRA adds the "Claim Form Attached" icon after the patient name.
        Execute("UPDATE INS_PROCEDURE_REQUEST SET INS_CLAIMFORM = 'claim.pdf' WHERE INC_SLNO = 'PRA'")

        ' This request spells the to-date key "Tdate".
        Dim html As String = Page("ReqType=ApproedReqPRO&FDate=10/11/2026&Tdate=12/11/2026")
        Assert.Equal(2, Count(html, "class='PLink'"))
        Assert.Contains("<td>POL-PRA</td>" & vbLf & "<td>0000000701</td>", html)
        Assert.Contains("Mr. ali hassan  <img title='Claim Form Attached'", html)
        ' The age comes from the birth date set in ResetRows.
        Assert.Contains(">30</span>Y ", html)
        Assert.Contains(" / Male</td>" & vbLf & "<td>OP</td>" & vbLf & "<td>Dr Salim</td>" & vbLf & "<td>10-Nov-2026</td>" & vbLf & "<td>Low</td>", html)
        ' Patient 702 has no birth date, so only " / Female" is shown.
        Assert.Contains("<td> / Female</td>", html)
        Assert.Contains("<td>12-Nov-2026</td>", html)
        Assert.Contains("data-ptno='0000000702' data-Slno='PRB' data-screen='Y'", html)
        Assert.DoesNotContain("PRLATE", html)
        Assert.DoesNotContain("PRSENT", html)

        ' Without a to-date the range is the from-date alone.
        html = Page("ReqType=ApproedReqPRO&FDate=13/11/2026")
        Assert.Equal(1, Count(html, "class='PLink'"))
        Assert.Contains("data-Slno='PRLATE'", html)
        Assert.Contains("No Procedure Requests !", Page("ReqType=ApproedReqPRO&FDate=11/11/2026"))
    End Sub

    <Fact>
    Public Sub DashBoardPSRequestPROListsPendingAndSentRequests()
        ResetRows()
        AddRequestsInEveryStatus()

        ' The dashboard list marks its sections by name, so the pending part runs from PP to SP
        ' and the sent part to the end of the table body.
        Dim html As String = Page("ReqType=INS_DashBoardPSRequestPRO&" & Range & "&Status=All&FilterBy=ALL")
        Dim pending As String = Part(html, "name='PP'", "name='SP'")
        Dim sent As String = Part(html, "name='SP'", "</tbody>")
        Assert.Equal(3, Count(pending, "class='PLink'"))
        Assert.Contains("data-Slno='PRN' data-screen='N'", pending)
        Assert.Contains(">Int. Query Replied</div>", pending)
        ' The photo is under the web image path of the hospital settings.
        Assert.Contains("<img src='http://127.0.0.1:8080/Images/PatientPhoto/p701.jpg' style='width:20px;vertical-align: bottom;' id='imgPatient'/>", pending)
        Assert.Contains("<td>Gulf Tpa</td>", pending)
        Assert.Contains("<td>01-Nov-2026</td>", pending)
        Assert.Equal(6, Count(sent, "class='PLink'"))
        ' PRY, at index 8, is requested on day 9 and sent on day 29.
        Assert.Contains("<td>09-Nov-2026</td>" & vbLf & "<td style='width:5px'></td>" & vbLf & "<td>29-Nov-2026</td>", sent)
        ' The dashboard labels a Y request "Completed", where PSRequestPRO shows "Completed(F)".
        Assert.Contains("<div title='Completed' class='Arrived RowLegend'>Completed</div>", sent)
        Assert.Contains(">Ext. Query Submitted</div>", sent)
        Assert.Contains("<img src='http://127.0.0.1:8080/Images/PatientPhoto/p701.jpg'", sent)

        html = Page("ReqType=INS_DashBoardPSRequestPRO&" & Range & "&Status=All&FilterBy=YP")
        Assert.Equal(1, Count(html, "class='PLink'"))
        Assert.Contains("data-Slno='PRY'", html)
    End Sub

    <Fact>
    Public Sub DashBoardPSRequestPROInsprereqShowsTheLinesUnderTheRequestDate()
        ResetRows()
        AddRequest("PRA", "0000000701", "N", New Date(2026, 11, 2))
        AddLine(1, "PRA", "knee xray", "N", 150D)
        AddLine(2, "PRA", "mri scan", "Y", 400D, 25D)
        AddRequest("PRB", "0000000702", "S", New Date(2026, 11, 7), New Date(2026, 11, 8))
        AddLine(3, "PRB", "ct scan", "R")

        Dim html As String = Page("ReqType=INS_DashBoardPSRequestPRO&" & Range & "&Status=All&page=Insprereq&ptno=")
        ' Two lines of PRA and one of PRB give three rows.
        Assert.Equal(3, Count(Part(html, "<tbody>", "</tbody>"), "<tr>"))
        ' The request date is printed in each line's row, between the insurer and the procedure
        ' name.
        Assert.Contains("<td style='width:10%;'>Oman Insurance</td>" & vbLf & "      <td style='width:10%;'> 02-Nov-2026</td>" & vbLf &
                        "      <td style='width:15%;'>Knee Xray</td>", html)
        Assert.Contains("<td style='width:15%;'>Mri Scan</td>" & vbLf & "      <td style='width:10%;'>1</td>" & vbLf &
                        "      <td style='width:10%;text-align:right; padding-right: 2%;'>400.00</td>" & vbLf &
                        "      <td style='width:10%;text-align:right; padding-right: 2%;'>25.00</td>" & vbLf &
                        "      <td style='width:10%;text-align:right; padding-right: 2%;'>300.00</td>" & vbLf &
                        "      <td style='width:10%;text-align:right; padding-right: 2%;'>Approved</td>", html)
        Assert.Contains("<td style='width:10%;'> 07-Nov-2026</td>", html)
        Assert.Contains(">Rejected</td>", html)

        ' A range with no requests gives the empty message, written with a lower-case "procedure".
        Assert.Contains("No procedure Requests", Page("ReqType=INS_DashBoardPSRequestPRO&FDate=01/01/2026&TDate=31/01/2026&Status=All&page=Insprereq"))
    End Sub

    <Fact>
    Public Sub DashboardChartsPendingSentAndCompletedRequests()
        ResetRows()
        ' The first range counts Pending 1 (PRN1), Sent 2 (PRS1 and PRS2) and Completed 3 (the Y
        ' requests). The Q request adds to none of the three.
        AddRequest("PRN1", "0000000701", "N", New Date(2026, 11, 2))
        AddRequest("PRS1", "0000000701", "S", New Date(2026, 11, 3), New Date(2026, 11, 4))
        AddRequest("PRS2", "0000000702", "S", New Date(2026, 11, 20), New Date(2026, 11, 21))
        AddRequest("PRY1", "0000000702", "Y", New Date(2026, 11, 21), New Date(2026, 11, 22), New Date(2026, 11, 23))
        AddRequest("PRY2", "0000000701", "Y", New Date(2026, 11, 22), New Date(2026, 11, 23), New Date(2026, 11, 24))
        AddRequest("PRY3", "0000000702", "Y", New Date(2026, 11, 23), New Date(2026, 11, 24), New Date(2026, 11, 25))
        AddRequest("PRQ1", "0000000702", "Q", New Date(2026, 11, 23), New Date(2026, 11, 24))

        Dim html As String = Page("ReqType=Dashboard&" & Range)
        Assert.Contains("<chart caption='Procedure Request' xAxisName='Status' ", html)
        Assert.Contains("<set label='Pending' value='1' link='http://fusioncharts.com' />" & vbLf &
                        "<set label='Sent' value='2' link='http://fusioncharts.com' />" & vbLf &
                        "<set label='Completed' value='3' link='http://fusioncharts.com' />", html)

        ' With no pending request in the range, Sent and Completed still count.
        html = Page("ReqType=Dashboard&FDate=15/11/2026&TDate=30/11/2026")
        Assert.Contains("<set label='Pending' value='0' link='http://fusioncharts.com' />" & vbLf &
                        "<set label='Sent' value='1' link='http://fusioncharts.com' />" & vbLf &
                        "<set label='Completed' value='3' link='http://fusioncharts.com' />", html)
    End Sub

End Class
