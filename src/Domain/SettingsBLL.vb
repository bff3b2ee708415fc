Imports MySqlConnector

Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' Reads one hospital setting and searches two name lists. Each method opens its own
    ''' ClassDbFunctions and runs a single query; the searches return code and name pairs sorted by
    ''' name.
    ''' </summary>
    Public Class SettingsBLL

        Public Function GetHospitalSettings() As HospitalSettingsDto
            Dim objHospitalSettings As New HospitalSettingsDto
            Dim dt As DataTable = New ClassDbFunctions().GetDataTable("SELECT HOC_WEB_IMAGEPATH FROM HOSPITAL")
            ' Only the first HOSPITAL row is read; with no row, the DTO comes back with
            ' WebImagePath unset.
            If dt.Rows.Count > 0 Then objHospitalSettings.WebImagePath = Convert.ToString(dt.Rows(0)("HOC_WEB_IMAGEPATH"))
            Return objHospitalSettings
        End Function

        ''' <summary>
        ''' The schemes whose name holds the raw word.
        ''' </summary>
        Public Function GetScheme(ByVal sWord As String) As DataTable
            ' A null word is sent as "", the same as an empty search; both sides are upper-cased,
            ' so case is ignored.
            Return New ClassDbFunctions().GetDataTable(
                "SELECT SC_CODE AS SCHEMECODE, SCC_DESC AS SCHEMENAME FROM SCHEME" &
                " WHERE UPPER(SCC_DESC) LIKE '%' || UPPER(@WORD) || '%' ORDER BY SCC_DESC",
                New MySqlParameter("@WORD", If(sWord, "")))
        End Function

        ''' <summary>
        ''' The insurance organisations whose name holds the raw word.
        ''' </summary>
        Public Function GetInsuranceOrganisation(ByVal sWord As String) As DataTable
            ' Matches names the same way as GetScheme.
            Return New ClassDbFunctions().GetDataTable(
                "SELECT OR_CODE AS ORGANISATIONCODE, ORC_NAME AS ORGANISATION FROM INS_ORGANISATION" &
                " WHERE UPPER(ORC_NAME) LIKE '%' || UPPER(@WORD) || '%' ORDER BY ORC_NAME",
                New MySqlParameter("@WORD", If(sWord, "")))
        End Function

    End Class

End Namespace
