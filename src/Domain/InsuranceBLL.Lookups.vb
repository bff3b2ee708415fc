Imports MySqlConnector

Namespace Cylaza.Mediware.CAS.Domain

    Partial Public Class InsuranceBLL

        Public Function GetTPA(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetTPAName(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetRejCat(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetInsuranceList(ByVal sTpaCode As String, ByVal sWord As String, Optional ByVal sTopUp As String = "", Optional ByVal sInCode As String = "") As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetPolicy(ByVal sInsCode As String, ByVal sTpaCode As String, ByVal sWord As String, ByVal sSchemeCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetCustomer(ByVal sWord As String, ByVal sHoCode As String, ByVal sCustType As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetBedDetails(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetNSDiagnosisList(ByVal sDoCode As String, ByVal sVisitSlno As String, ByVal sPatType As String, ByVal sIpNo As String, ByVal sPtNo As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetInsuranceName(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadInsuranceDetails(ByVal sPtNo As String, ByVal sInsSlno As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function RejectionCategoryofBillsettlement(ByVal sType As String, ByVal sStatus As String, ByVal sCondition As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetRelation(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetPatient(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetDoctors(ByVal sWord As String, ByVal sSpCode As String, ByVal sHoCode As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function GetSpeciality(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadDiscountAuthority(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

        Public Function LoadDiscountCategory(ByVal sWord As String) As DataTable
            Throw New NotImplementedException()
        End Function

    End Class

End Namespace
