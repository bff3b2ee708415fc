Imports System.Web

Namespace ASP

    <System.Runtime.CompilerServices.CompilerGlobalScope()>
    Public Class insurance_insajaxrequest_aspx
        Inherits Global.InsAjaxRequest

        ''' <summary>
        ''' Shared by all instances, so the dependency list is built only when the first instance is
        ''' constructed and reused afterwards.
        ''' </summary>
        Private Shared __initialized As Boolean
        Private Shared __fileDependencies As Object

        <DebuggerNonUserCode()>
        Public Sub New()
            Me.AppRelativeVirtualPath = "~/Insurance/InsAjaxRequest.aspx"
            If Not __initialized Then
                Dim dependencies As String() = New String() {"~/Insurance/InsAjaxRequest.aspx", "~/Insurance/InsAjaxRequest.aspx.vb"}
                __fileDependencies = GetWrappedFileDependencies(dependencies)
                __initialized = True
            End If
            ' ScriptTimeout is in seconds, so requests to this page get a very long time limit.
            Server.ScriptTimeout = 30000000
        End Sub

        Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
            Get
                ' False means handlers such as Page_Load are not wired up by name and must be
                ' attached explicitly.
                Return False
            End Get
        End Property

        <DebuggerNonUserCode()>
        Private Sub __BuildControlTree(ByVal __ctrl As insurance_insajaxrequest_aspx)
            ' Only culture setup happens here; no child controls are built.
            InitializeCulture()
        End Sub

        <DebuggerNonUserCode()>
        Protected Overrides Sub FrameworkInitialize()
            MyBase.FrameworkInitialize()
            __BuildControlTree(Me)
            ' This relies on the list that the constructor stores, so construction must run first.
            AddWrappedFileDependencies(__fileDependencies)
            ' This turns on validation of form, query string and cookie values when they are read
            ' later.
            Request.ValidateInput()
        End Sub

        <DebuggerNonUserCode()>
        Public Overrides Function GetTypeHashCode() As Integer
            Return 5381
        End Function

        <DebuggerNonUserCode()>
        Public Overrides Sub ProcessRequest(ByVal context As HttpContext)
            MyBase.ProcessRequest(context)
        End Sub

    End Class

End Namespace
