Imports MySqlConnector

Namespace Cylaza.Mediware.CAS.Domain

    Public Class PatientBLL

        ''' <summary>
        ''' One row for the patient, with the age in years, months and days up to today. The other
        ''' parameters are accepted as the callers pass them.
        ''' </summary>
        Public Function GetPatientById(ByVal sPatientNo As String, ByVal sVisitNo As String, ByVal sIpNo As String, ByVal sOpNo As String, ByVal sMode As String) As DataTable
            Return New ClassDbFunctions().GetDataTable(
                "SELECT P.PT_NO, PTC_TITLE, PTC_PTNAME, PTC_SEX, PTD_DOB, PTC_MOBILE, PTC_PHOTO AS PatientPhoto," &
                " AG.YEARAGE AS PTN_YEARAGE, AG.MONTHAGE AS PTN_MONTHAGE, AG.DAYAGE AS PTN_DAYAGE" &
                " FROM PATIENT P JOIN PATIENT_AGE AG ON AG.PT_NO = P.PT_NO WHERE P.PT_NO = @PTNO",
                New MySqlParameter("@PTNO", sPatientNo))
        End Function

        ''' <summary>
        ''' A number made only of digits is padded with zeros to the ten digits of PT_NO; anything
        ''' else (such as "ALL") is returned trimmed.
        ''' </summary>
        Public Function PatientNumberConvert(ByVal sPatientNo As String) As String
            If sPatientNo Is Nothing Then Return ""
            sPatientNo = sPatientNo.Trim
            If sPatientNo <> "" AndAlso sPatientNo.All(AddressOf Char.IsDigit) Then Return sPatientNo.PadLeft(10, "0"c)
            Return sPatientNo
        End Function

    End Class

End Namespace
