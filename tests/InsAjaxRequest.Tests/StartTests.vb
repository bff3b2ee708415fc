Imports System.Net.Http

''' <summary>
''' Every test here calls the page through the module's shared signed-in client unless it passes a
''' client of its own, and reads the answer as one HTML string.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub WithoutSignInEveryRequestAnswersSessionExpired()
        ' A new client carries no session cookie, so the page finds no signed-in session and
        ' answers with the expiry text alone instead of running the request.
        Using client As New HttpClient With {.BaseAddress = New Uri(BaseUrl)}
            Assert.Equal("Session Expired.", GetPage("ReqType=EMR-GetDateTime", client))
        End Using
    End Sub

    <Fact>
    Public Sub GetDateTimeWritesServerDateAndTime()
        Dim html As String = GetPage("ReqType=EMR-GetDateTime")
        ' The invariant culture keeps the expected day and month names in English whatever the
        ' test machine's culture is.
        Assert.Contains("<span id='spnServerDate' class='ServerDate'>" & Date.Today.ToString("dd dddd, MMM yyyy", Globalization.CultureInfo.InvariantCulture) & "</span>", html)
        Assert.Matches("id='spnServerTime' class='ServerTime'>\d\d:\d\d:\d\d [AP]M </span>", html)
    End Sub

    <Fact>
    Public Sub LoadPatientInfoWritesThePatientCard()
        ' Deleting first lets the inserts run again on the shared database without duplicate-key
        ' errors.
        Execute("DELETE FROM PATIENT WHERE PT_NO IN ('0000000101', '0000000102')")
        ' Birth date is today minus two years and five days, which the age cell later shows as "2
        ' Years, 5 Days".
        Execute("INSERT INTO PATIENT VALUES ('0000000101', 'Mr.', 'john smith', 'M', @p0, '0501234567', NULL)", Date.Today.AddYears(-2).AddDays(-5))
        Execute("INSERT INTO PATIENT VALUES ('0000000102', 'Mrs', 'mary jones', 'F', NULL, NULL, 'p102.jpg')")

        Dim html As String = GetPage("ReqType=EMR-LoadPatientInfo&pt_no=0000000101&VisitSlno=7&VisitDate=01/12/2026")
        ' Patient 101 has a null photo, so the card falls back to the no-photo image.
        Assert.Contains("src='../Img/nophoto.png'", html)
        Assert.Contains("<div id='lblPatId' style='color: rgb(255, 0, 41);'>0000000101</div>", html)
        ' The card writes the title and then each word of the stored lower-case name with a
        ' capital letter.
        Assert.Contains(">Mr. John Smith </div>", html)
        Assert.Contains("<div id='lblPatDOB'>Male, " & Date.Today.AddYears(-2).AddDays(-5).ToString("dd/MM/yyyy") & "</div>", html)
        Assert.Contains("<div id='lblPatAge'>2 Years, 5 Days</div>", html)
        Assert.Contains(">0501234567</div>", html)
        Assert.Contains("<input type='hidden' id='hdnVisitNo' value='7'/>", html)
        Assert.Contains("<input type='hidden' id='hdnVisitDate' value='01/12/2026'/>", html)
        Assert.Contains("<div id='divPatientToolBar' style='margin-top:30px'>", html)

        ' With a photo and no birth date: the photo under the web image path, the gender alone.
        html = GetPage("ReqType=EMR-LoadPatientInfo&pt_no=0000000102")
        Assert.Contains("src='http://127.0.0.1:8080/Images\PatientPhoto\p102.jpg'", html)
        Assert.Contains("<div id='lblPatDOB'>Female</div>", html)
        Assert.Contains("<div id='lblPatAge'></div>", html)
        Assert.Contains("<div id='divPatientToolBar'>", html)
    End Sub

    <Fact>
    Public Sub LoadPatientInfoOfAnUnknownNumberWritesNothing()
        ' An unknown patient number gives an empty body, not an error text.
        Assert.Equal("", GetPage("ReqType=EMR-LoadPatientInfo&pt_no=0000999999"))
    End Sub

End Class
