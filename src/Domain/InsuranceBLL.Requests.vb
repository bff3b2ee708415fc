Imports MySqlConnector

Namespace Cylaza.Mediware.CAS.Domain

    Partial Public Class InsuranceBLL

        Public Function GetProcedureRequests(ByVal dFrom As Date, ByVal dTo As Date, ByVal sStatus As String, Optional ByVal sMode As String = "", Optional ByVal sTpa As String = "", Optional ByVal sInsurance As String = "", Optional ByVal sDoctor As String = "", Optional ByVal sPtNo As String = "", Optional ByVal sListType As String = "ALL") As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetProcedureDetails(ByVal sIncSlno As String, ByVal sStatus As String, Optional ByVal sFlag As String = "") As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetProcedureDetails_pro(ByVal sIncSlno As String, ByVal sStatus As String, ByVal sFlag As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetApproveFile_detl(ByVal sSlno As String, ByVal dFrom As Date, ByVal dTo As Date, ByVal sDocType As String) As DataTable
            Throw New NotImplementedException()
        End Function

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
