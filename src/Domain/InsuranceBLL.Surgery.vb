Imports MySqlConnector

Namespace Cylaza.Mediware.CAS.Domain

    Partial Public Class InsuranceBLL

        ''' <summary>
        ''' Surgery requests booked in the date range. A status with a leading "P" asks for the
        ''' pending list (P, I, E); any other status for the requests sent on (S, A, R, Q, D, W).
        ''' TPA, insurance, doctor and patient filter by code unless "" or "ALL". The request type
        ''' and booking number are always "" from the page and are not used.
        ''' </summary>
        Public Function GetSurgeryRequests(ByVal sStatus As String, ByVal sReqType As String, ByVal sTpa As String, ByVal sInsurance As String, ByVal sDoctor As String, ByVal dFrom As Date, ByVal dTo As Date, ByVal sBookingNo As String, ByVal sPtNo As String) As DataTable
            Dim sStatuses As String = If(If(sStatus, "").StartsWith("P"), "PIE", "SARQDW")
            Return objDb.GetDataTable(
                "SELECT S.INS_STATUS, P.PT_NO AS PatientNo, P.PTC_PHOTO AS PATIENTPHOTO, P.PTC_TITLE AS SalDesc," &
                " P.PTC_PTNAME AS PatientName, S.PTYPE AS PType, NVL(P.PTC_SEX, 'O') AS Sex," &
                " AG.YEARAGE AS YearAge, AG.MONTHAGE AS MonthAge, AG.DAYAGE AS DayAge," &
                " S.SRC_DESC, T.TPC_NAME AS TPA_NAME, I.INC_DESC, D.DOC_NAME, S.NSC_DESC," &
                " TO_CHAR(S.TBD_DATE, 'DD-MON-YYYY') AS TBD_DATE, TO_CHAR(S.BKD_DATE, 'DD-MON-YYYY') AS BKD_DATE," &
                " S.REQTYPE AS reqtype, S.TB_SLNO, S.IQC_QUERYASKTO, S.SFILEPATH AS sfilepath, S.APPRFILEPATH AS apprfilepath" &
                " FROM INS_SURGERYREQ S JOIN PATIENT P ON P.PT_NO = S.PT_NO JOIN PATIENT_AGE AG ON AG.PT_NO = S.PT_NO" &
                " LEFT JOIN TPA T ON T.TP_CODE = S.TP_CODE" &
                " LEFT JOIN INSURANCE_COMPANY I ON I.IN_CODE = S.IN_CODE" &
                " LEFT JOIN DOCTOR D ON D.DO_CODE = S.DO_CODE" &
                " WHERE INSTR(@STATUSES, S.INS_STATUS) > 0 AND DATE(S.BKD_DATE) BETWEEN @FDATE AND @TDATE" &
                " AND (@TPA = '' OR S.TP_CODE = @TPA) AND (@INS = '' OR S.IN_CODE = @INS)" &
                " AND (@DOC = '' OR S.DO_CODE = @DOC) AND (@PTNO = '' OR S.PT_NO = @PTNO)" &
                " ORDER BY S.BKD_DATE, S.TB_SLNO",
                New MySqlParameter("@STATUSES", sStatuses),
                New MySqlParameter("@FDATE", dFrom.Date), New MySqlParameter("@TDATE", dTo.Date),
                New MySqlParameter("@TPA", FilterValue(sTpa)), New MySqlParameter("@INS", FilterValue(sInsurance)),
                New MySqlParameter("@DOC", FilterValue(sDoctor)), New MySqlParameter("@PTNO", FilterValue(sPtNo)))
        End Function

        ''' <summary>
        ''' Pre-approval requests made in the date range. A status with a leading "P" asks for the
        ''' pending list (N, I, E); any other status for the requests sent on (S, A, R, Q, D, W).
        ''' ExtendStatus is "E" once an extension was asked, else "N".
        ''' </summary>
        Public Function GetInsurancePreRequestList(ByVal dFrom As Date, ByVal dTo As Date, ByVal sStatus As String, ByVal sPtNo As String) As DataTable
            Dim sStatuses As String = If(If(sStatus, "").StartsWith("P"), "NIE", "SARQDW")
            Return objDb.GetDataTable(
                "SELECT P.PT_NO AS PatientNo, P.PTC_PHOTO AS PATIENTPHOTO, P.PTC_TITLE AS SalDesc, P.PTC_PTNAME AS PatientName," &
                " A.IPA_PTYPE AS PType, CASE WHEN A.IPA_EXREQDATE IS NULL THEN 'N' ELSE 'E' END AS ExtendStatus," &
                " AG.YEARAGE AS YearAge, AG.MONTHAGE AS MonthAge, AG.DAYAGE AS DayAge," &
                " T.TPC_NAME AS TpaName, I.INC_DESC AS InsDesc, PO.POC_NAME AS PolicyName, A.IPA_POLICYNO AS PolicyNo," &
                " D.DOC_NAME AS DoctorName, A.IPA_BEDNO AS BedNo, A.IPA_REQAMT AS PreReqAmnt, A.IPA_APPRAMT AS ApprAmnt," &
                " A.IPA_SLNO AS PreReqSlNo, A.IPA_STATUS AS PreReqStatus, A.IPA_QUERYASKTO AS IQC_QUERYASKTO" &
                " FROM INS_PREAPPROVAL A JOIN PATIENT P ON P.PT_NO = A.PT_NO JOIN PATIENT_AGE AG ON AG.PT_NO = A.PT_NO" &
                " LEFT JOIN TPA T ON T.TP_CODE = A.TP_CODE" &
                " LEFT JOIN INSURANCE_COMPANY I ON I.IN_CODE = A.IN_CODE" &
                " LEFT JOIN POLICY PO ON PO.PO_CODE = A.PO_CODE" &
                " LEFT JOIN DOCTOR D ON D.DO_CODE = A.DO_CODE" &
                " WHERE INSTR(@STATUSES, A.IPA_STATUS) > 0 AND DATE(A.IPA_REQDATE) BETWEEN @FDATE AND @TDATE" &
                " AND (@PTNO = '' OR A.PT_NO = @PTNO)" &
                " ORDER BY A.IPA_REQDATE, A.IPA_SLNO",
                New MySqlParameter("@STATUSES", sStatuses),
                New MySqlParameter("@FDATE", dFrom.Date), New MySqlParameter("@TDATE", dTo.Date),
                New MySqlParameter("@PTNO", FilterValue(sPtNo)))
        End Function

        ''' <summary>
        ''' The pre-approval request table: requests made in the date range, with their approval
        ''' and extension. Status (a code), insurance, TPA and patient filter unless "" or "ALL".
        ''' Dates come as DD/MM/YYYY text; exstatus is "Extended" once an extension was asked.
        ''' </summary>
        Public Function GetPreapprovalRequestList(ByVal dFrom As Date, ByVal dTo As Date, ByVal sStatus As String, ByVal sInsurance As String, ByVal sTpa As String, ByVal sPtNo As String) As DataTable
            Return objDb.GetDataTable(
                "SELECT A.IPA_SLNO AS slno, P.PT_NO AS patientno, P.PTC_PTNAME AS patientname, T.TPC_NAME AS tpa," &
                " I.INC_DESC AS insurance, PO.POC_NAME AS PolicyName, A.IPA_POLICYNO AS PolicyNo, A.IPA_DAYS AS Days," &
                " A.IPA_BEDNO AS BedNo, TO_CHAR(A.IPA_REQDATE, 'DD/MM/YYYY') AS ReqDate, A.IPA_REQAMT AS PreReqAmt," &
                " TO_CHAR(A.IPA_APPRDATE, 'DD/MM/YYYY') AS ApprDate, A.IPA_APPRCODE AS Approvalcode, A.IPA_APPRAMT AS ApprovdAmt," &
                " DECODE(A.IPA_STATUS, 'N', 'Pending', 'S', 'Sent', 'A', 'Approved', 'R', 'Rejected', 'Q', 'Ext. Query Asked'," &
                " 'D', 'Ext. Query Replied', 'I', 'Int. Query Asked', 'E', 'Int. Query Replied', 'W', 'Ext. Query Submitted') AS status," &
                " CASE WHEN A.IPA_EXREQDATE IS NULL THEN '' ELSE 'Extended' END AS exstatus, A.IPA_EXDAYS AS ExDays," &
                " TO_CHAR(A.IPA_EXREQDATE, 'DD/MM/YYYY') AS ExReqDate, A.IPA_EXREQAMT AS ExPreReqAmt," &
                " TO_CHAR(A.IPA_EXAPPRDATE, 'DD/MM/YYYY') AS ExApprDate, A.IPA_EXAPPRCODE AS ExApprovalcode," &
                " A.IPA_EXAPPRAMT AS ExApprovdAmt, A.IPA_REMARKS AS Remarks" &
                " FROM INS_PREAPPROVAL A JOIN PATIENT P ON P.PT_NO = A.PT_NO" &
                " LEFT JOIN TPA T ON T.TP_CODE = A.TP_CODE" &
                " LEFT JOIN INSURANCE_COMPANY I ON I.IN_CODE = A.IN_CODE" &
                " LEFT JOIN POLICY PO ON PO.PO_CODE = A.PO_CODE" &
                " WHERE DATE(A.IPA_REQDATE) BETWEEN @FDATE AND @TDATE AND (@STATUS = '' OR A.IPA_STATUS = @STATUS)" &
                " AND (@INS = '' OR A.IN_CODE = @INS) AND (@TPA = '' OR A.TP_CODE = @TPA) AND (@PTNO = '' OR A.PT_NO = @PTNO)" &
                " ORDER BY A.IPA_REQDATE, A.IPA_SLNO",
                New MySqlParameter("@FDATE", dFrom.Date), New MySqlParameter("@TDATE", dTo.Date),
                New MySqlParameter("@STATUS", FilterValue(sStatus)), New MySqlParameter("@INS", FilterValue(sInsurance)),
                New MySqlParameter("@TPA", FilterValue(sTpa)), New MySqlParameter("@PTNO", FilterValue(sPtNo)))
        End Function

    End Class

End Namespace
