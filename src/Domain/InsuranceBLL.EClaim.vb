Imports MySqlConnector

Namespace Cylaza.Mediware.CAS.Domain

    Partial Public Class InsuranceBLL

        Public Function GetFileuploadedDetailsEcliam(ByVal dFrom As Date, ByVal dTo As Date) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetUploadedFilesEcliam(ByVal dFrom As Date, ByVal dTo As Date) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetSubmissionEclaim(ByVal dFrom As Date, ByVal dTo As Date, ByVal sCompany As String, ByVal sTpa As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetReSubmissionEclaim(ByVal dFrom As Date, ByVal dTo As Date, ByVal sCompany As String, ByVal sTpa As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetSubmFilesDetails(ByVal dFrom As Date, ByVal dTo As Date) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetReimbursementStatus(ByVal dFrom As Date, ByVal dTo As Date) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetReimbursementStatus1(ByVal dFrom As Date, ByVal dTo As Date) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetReimbursementStatus2(ByVal dFrom As Date, ByVal dTo As Date) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetReimbursementStatus3(ByVal dFrom As Date, ByVal dTo As Date) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetBillDetailsIndmode(ByVal dFrom As Date, ByVal dTo As Date, ByVal sPtNo As String, ByVal sPtName As String, ByVal sBillNo As String, ByVal sBillType As String, ByVal sType As String, ByVal sFlag As String, ByVal sDoctor As String, ByVal sFlag2 As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
