Imports MySqlConnector

Namespace Cylaza.Mediware.CAS.Domain

    Public Class DoctorBLL

        Public Function GetDatatable(ByVal sCondition As String, ByVal sHoCode As String, ByVal sOrderBy As String, ByVal sFields As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
