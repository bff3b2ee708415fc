Namespace Cylaza.Mediware.CAS.Core

    ''' <summary>
    ''' Carries a single string setting, the web image path, with no checks or defaults.
    ''' </summary>
    Public Class HospitalSettingsDto
        Public Property WebImagePath As String
    End Class

End Namespace
