Imports System.IO
Imports System.Net.Http
Imports System.Xml.Linq
Imports MySqlConnector

' The tests share one database, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The site that ./run.sh started, and its database, as the tests reach them.
''' </summary>
Public Module Site

    Public ReadOnly BaseUrl As String = "http://127.0.0.1:8080/"
    Private ReadOnly SignedIn As HttpClient = SignIn("UTEST", "01")

    ''' <summary>
    ''' A client whose session went through the sign-in stand-in.
    ''' </summary>
    Public Function SignIn(ByVal userCode As String, ByVal hoCode As String) As HttpClient
        Dim client As New HttpClient(New HttpClientHandler With {.UseCookies = True}) With {.BaseAddress = New Uri(BaseUrl)}
        client.GetStringAsync("SignIn.aspx?UserCode=" & userCode & "&HoCode=" & hoCode).Wait()
        Return client
    End Function

    ''' <summary>
    ''' The page's answer to a signed-in request, e.g. GetPage("ReqType=EMR-GetDateTime").
    ''' </summary>
    Public Function GetPage(ByVal query As String, Optional ByVal client As HttpClient = Nothing) As String
        Return If(client, SignedIn).GetStringAsync("Insurance/InsAjaxRequest.aspx?" & query).Result
    End Function

    ''' <summary>
    ''' Runs SQL against the site's database; the values are @p0, @p1, ...
    ''' </summary>
    Public Sub Execute(ByVal sql As String, ByVal ParamArray values() As Object)
        Using con As New MySqlConnection(ConnectionString())
            con.Open()
            Using cmd As New MySqlCommand(sql, con)
                For i As Integer = 0 To values.Length - 1
                    cmd.Parameters.AddWithValue("@p" & i, values(i))
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The connection string of src/Web.config, found above the test's folder.
    ''' </summary>
    Private Function ConnectionString() As String
        Dim dir As New DirectoryInfo(AppContext.BaseDirectory)
        Do Until File.Exists(Path.Combine(dir.FullName, "src", "Web.config"))
            dir = dir.Parent
        Loop
        Dim config As XDocument = XDocument.Load(Path.Combine(dir.FullName, "src", "Web.config"))
        Return config.Descendants("add").First(Function(e) CStr(e.Attribute("name")) = "CAS").Attribute("connectionString").Value
    End Function

End Module
