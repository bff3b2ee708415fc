Imports MySqlConnector

Namespace Cylaza.Mediware.CAS.Domain

    Partial Public Class InsuranceBLL

        Public Function GetSurgeryRequests(ByVal sStatus As String, ByVal sReqType As String, ByVal sTpa As String, ByVal sInsurance As String, ByVal sDoctor As String, ByVal dFrom As Date, ByVal dTo As Date, ByVal sBookingNo As String, ByVal sPtNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetInsurancePreRequestList(ByVal dFrom As Date, ByVal dTo As Date, ByVal sStatus As String, ByVal sPtNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetPreapprovalRequestList(ByVal dFrom As Date, ByVal dTo As Date, ByVal sStatus As String, ByVal sInsurance As String, ByVal sTpa As String, ByVal sPtNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
