' Stand-in for the larger program's sign-in, which is not part of this module. It checks no
' password: SignIn.aspx?UserCode=..&HoCode=.. puts both values into the session, as the real
' sign-in would, so that the insurance page answers.
Public Class SignInStub
    Implements IHttpHandler, SessionState.IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        context.Session("UserCode") = context.Request("UserCode")
        context.Session("HoCode") = context.Request("HoCode")
        context.Response.Write("Signed in.")
    End Sub

End Class
