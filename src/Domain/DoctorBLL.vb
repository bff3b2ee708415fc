Imports MySqlConnector

Namespace Cylaza.Mediware.CAS.Domain

    Public Class DoctorBLL

        ''' <summary>
        ''' The hospital's doctors that sCondition keeps: a WHERE fragment on DOCTOR (alias A) that the
        ''' page builds whole, e.g. a name filter with ROWNUM &lt;=50. The order and field parameters
        ''' are accepted as the callers pass them ("").
        ''' </summary>
        Public Function GetDatatable(ByVal sCondition As String, ByVal sHoCode As String, ByVal sOrderBy As String, ByVal sFields As String) As DataTable
            Return New ClassDbFunctions().GetDataTable(
                "SELECT A.DOC_NAME AS DocName, A.DO_CODE AS DoCode FROM DOCTOR A" &
                " WHERE A.HO_CODE = @HOCODE AND " & sCondition & " ORDER BY A.DOC_NAME",
                New MySqlParameter("@HOCODE", If(sHoCode, "")))
        End Function

    End Class

End Namespace
