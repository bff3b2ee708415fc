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

        ''' <summary>
        ''' The files attached to a request in the date range. The procedure screens pass "" as the
        ''' document type, which stands for their own type, "Procedure".
        ''' </summary>
        Public Function GetApproveFile_detl(ByVal sSlno As String, ByVal dFrom As Date, ByVal dTo As Date, ByVal sDocType As String) As DataTable
            If sDocType = "" Then sDocType = "Procedure"
            Return objDb.GetDataTable("SELECT IDC_FILEPATH FROM INS_DOCUMENT WHERE IDC_REFSLNO = @SLNO AND IDC_DOCTYPE = @DOCTYPE" &
                                      " AND DATE(IDD_DATE) BETWEEN @FDATE AND @TDATE ORDER BY IDN_SLNO",
                                      New MySqlParameter("@SLNO", sSlno), New MySqlParameter("@DOCTYPE", sDocType),
                                      New MySqlParameter("@FDATE", dFrom.Date), New MySqlParameter("@TDATE", dTo.Date))
        End Function

    End Class

End Namespace
