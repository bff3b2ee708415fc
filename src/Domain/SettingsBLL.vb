Namespace Cylaza.Mediware.CAS.Domain

    Public Class SettingsBLL

        Public Function GetHospitalSettings() As HospitalSettingsDto
            Dim objHospitalSettings As New HospitalSettingsDto
            Dim dt As DataTable = New ClassDbFunctions().GetDataTable("SELECT HOC_WEB_IMAGEPATH FROM HOSPITAL")
            If dt.Rows.Count > 0 Then objHospitalSettings.WebImagePath = Convert.ToString(dt.Rows(0)("HOC_WEB_IMAGEPATH"))
            Return objHospitalSettings
        End Function

        Public Function GetScheme(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetInsuranceOrganisation(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
