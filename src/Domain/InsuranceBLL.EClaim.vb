Imports MySqlConnector

Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' E-claim reports (remittance files, held bills, submission batches) and reimbursements.
    ''' </summary>
    Partial Public Class InsuranceBLL

        ''' <summary>
        ''' Remittance files uploaded between the two dates, oldest first. The upload date comes back
        ''' twice, as SUBDATE and RESUBDATE, for the two screens that read it; FSTATUS 1 marks a
        ''' resubmission file.
        ''' </summary>
        Public Function GetFileuploadedDetailsEcliam(ByVal dFrom As Date, ByVal dTo As Date) As DataTable
            Return objDb.GetDataTable(
                "SELECT ECF_STATUS AS FSTATUS, ECF_DATE AS SUBDATE, ECF_DATE AS RESUBDATE, ECF_REMNO AS REM_NO," &
                " ECF_FILENAME AS FILENAME, NVL(ECF_NETAMT, 0) AS NETAMT, NVL(ECF_PAIDAMT, 0) AS PAIDAMT," &
                " NVL(ECF_REJAMT, 0) AS REJ" &
                " FROM EC_FILE WHERE DATE(ECF_DATE) BETWEEN @FDATE AND @TDATE ORDER BY ECF_DATE, ECF_SLNO",
                New MySqlParameter("@FDATE", dFrom.Date), New MySqlParameter("@TDATE", dTo.Date))
        End Function

        ''' <summary>
        ''' The same files with the number of claims each holds (REC_COUNT, empty when unknown).
        ''' </summary>
        Public Function GetUploadedFilesEcliam(ByVal dFrom As Date, ByVal dTo As Date) As DataTable
            Return objDb.GetDataTable(
                "SELECT ECF_STATUS AS FSTATUS, ECF_DATE AS SUBDATE, ECF_REMNO AS REM_NO, ECF_FILENAME AS FILENAME," &
                " NVL(ECF_NETAMT, 0) AS NETAMT, NVL(ECF_PAIDAMT, 0) AS PAIDAMT, NVL(ECF_REJAMT, 0) AS REJ," &
                " ECF_CLAIMCOUNT AS REC_COUNT" &
                " FROM EC_FILE WHERE DATE(ECF_DATE) BETWEEN @FDATE AND @TDATE ORDER BY ECF_DATE, ECF_SLNO",
                New MySqlParameter("@FDATE", dFrom.Date), New MySqlParameter("@TDATE", dTo.Date))
        End Function

        ''' <summary>
        ''' Bills held back from submission with an invoice date in the range. An empty or missing
        ''' company (insurance code) or tpa (TPA code) does not filter.
        ''' </summary>
        Public Function GetSubmissionEclaim(ByVal dFrom As Date, ByVal dTo As Date, ByVal sCompany As String, ByVal sTpa As String) As DataTable
            Return GetHeldBills("S", dFrom, dTo, sCompany, sTpa)
        End Function

        ''' <summary>
        ''' Bills held back from resubmission, with the same filters as GetSubmissionEclaim.
        ''' </summary>
        Public Function GetReSubmissionEclaim(ByVal dFrom As Date, ByVal dTo As Date, ByVal sCompany As String, ByVal sTpa As String) As DataTable
            Return GetHeldBills("R", dFrom, dTo, sCompany, sTpa)
        End Function

        ''' <summary>
        ''' Held bills of one mode ('S' submission, 'R' resubmission): insurer name, policy as the
        ''' sub group, patient, invoice and amount, by insurer and invoice date.
        ''' </summary>
        Private Function GetHeldBills(ByVal sMode As String, ByVal dFrom As Date, ByVal dTo As Date, ByVal sCompany As String, ByVal sTpa As String) As DataTable
            Return objDb.GetDataTable(
                "SELECT I.INC_DESC AS COMPANY, PO.POC_NAME AS SUBGROUP, H.PT_NO AS PTNO, H.EHB_INVNO AS INVNO," &
                " H.EHB_INVDATE AS INVDATE, NVL(H.EHB_AMOUNT, 0) AS AMT" &
                " FROM EC_HELD_BILL H" &
                " LEFT JOIN INSURANCE_COMPANY I ON I.IN_CODE = H.IN_CODE" &
                " LEFT JOIN POLICY PO ON PO.PO_CODE = H.PO_CODE" &
                " WHERE H.EHB_MODE = @MODE AND DATE(H.EHB_INVDATE) BETWEEN @FDATE AND @TDATE" &
                " AND (@COMPANY = '' OR H.IN_CODE = @COMPANY) AND (@TPA = '' OR H.TP_CODE = @TPA)" &
                " ORDER BY I.INC_DESC, H.EHB_INVDATE, H.EHB_INVNO",
                New MySqlParameter("@MODE", sMode),
                New MySqlParameter("@FDATE", dFrom.Date), New MySqlParameter("@TDATE", dTo.Date),
                New MySqlParameter("@COMPANY", If(sCompany, "").Trim), New MySqlParameter("@TPA", If(sTpa, "").Trim))
        End Function

        ''' <summary>
        ''' Claim submission batches made in the range: the TPA as customer, the insurer, the bill
        ''' count and amount, and the date the batch was sent (SDATE, empty until sent).
        ''' </summary>
        Public Function GetSubmFilesDetails(ByVal dFrom As Date, ByVal dTo As Date) As DataTable
            Return objDb.GetDataTable(
                "SELECT NVL(T.TPC_NAME, '') AS CUSTOMERNAME, NVL(I.INC_DESC, '') AS COMPANY, S.ECS_SUBNO AS SUBNO," &
                " S.ECS_DHPONO AS DHPONO, NVL(S.ECS_BILLCOUNT, 0) AS BILLCOUNT, NVL(S.ECS_AMOUNT, 0) AS SUBAMT," &
                " S.ECS_SUBMITDATE AS SDATE" &
                " FROM EC_SUBMISSION S" &
                " LEFT JOIN TPA T ON T.TP_CODE = S.TP_CODE" &
                " LEFT JOIN INSURANCE_COMPANY I ON I.IN_CODE = S.IN_CODE" &
                " WHERE DATE(S.ECS_DATE) BETWEEN @FDATE AND @TDATE ORDER BY S.ECS_DATE, S.ECS_SUBNO",
                New MySqlParameter("@FDATE", dFrom.Date), New MySqlParameter("@TDATE", dTo.Date))
        End Function

        ''' <summary>
        ''' Reimbursements received in the range; RID_RECVDDATE is the received date.
        ''' </summary>
        Public Function GetReimbursementStatus(ByVal dFrom As Date, ByVal dTo As Date) As DataTable
            Return GetReimbursementStage("RID_RECVDDATE", dFrom, dTo)
        End Function

        ''' <summary>
        ''' Reimbursements whose cheque was made in the range; RID_RECVDDATE carries the cheque date.
        ''' </summary>
        Public Function GetReimbursementStatus1(ByVal dFrom As Date, ByVal dTo As Date) As DataTable
            Return GetReimbursementStage("RID_CHEQUEDATE", dFrom, dTo)
        End Function

        ''' <summary>
        ''' Reimbursements acknowledged in the range; RID_RECVDDATE carries the acknowledge date.
        ''' </summary>
        Public Function GetReimbursementStatus2(ByVal dFrom As Date, ByVal dTo As Date) As DataTable
            Return GetReimbursementStage("RID_ACKDATE", dFrom, dTo)
        End Function

        ''' <summary>
        ''' Reimbursements returned in the range; RID_RECVDDATE carries the return date.
        ''' </summary>
        Public Function GetReimbursementStatus3(ByVal dFrom As Date, ByVal dTo As Date) As DataTable
            Return GetReimbursementStage("RID_RETURNDATE", dFrom, dTo)
        End Function

        ''' <summary>
        ''' Reimbursements whose stage date (a fixed column name from the four members above) falls
        ''' in the range, in stage-date order. The dates come back as DD/MM/YYYY text, the stage date
        ''' under the name RID_RECVDDATE.
        ''' </summary>
        Private Function GetReimbursementStage(ByVal sStageColumn As String, ByVal dFrom As Date, ByVal dTo As Date) As DataTable
            Return objDb.GetDataTable(
                "SELECT R.RI_NO, TO_CHAR(R.RID_DATE, 'DD/MM/YYYY') AS RID_DATE, R.PT_NO, P.PTC_PTNAME, R.BILLNO," &
                " TO_CHAR(R.BILLDATE, 'DD/MM/YYYY') AS BILLDATE, TO_CHAR(R." & sStageColumn & ", 'DD/MM/YYYY') AS RID_RECVDDATE," &
                " TO_CHAR(R.RID_DUEDATE, 'DD/MM/YYYY') AS RID_DUEDATE" &
                " FROM INS_REIMBURSEMENT R LEFT JOIN PATIENT P ON P.PT_NO = R.PT_NO" &
                " WHERE DATE(R." & sStageColumn & ") BETWEEN @FDATE AND @TDATE" &
                " ORDER BY R." & sStageColumn & ", R.RI_NO",
                New MySqlParameter("@FDATE", dFrom.Date), New MySqlParameter("@TDATE", dTo.Date))
        End Function

        ''' <summary>
        ''' Reimbursed bills whose request was received in the range, newest first. Patient number
        ''' ("" or "ALL" = all), part of the patient name, the exact bill number, the bill type code
        ''' ("SEL", "" or Nothing = all types) and the doctor code narrow the list. The screen always
        ''' passes "SEL", "Y" and "Y" for sType, sFlag and sFlag2: every status comes back, and the
        ''' page splits requested (R) from processed (C) and acknowledged (A) bills itself.
        ''' </summary>
        Public Function GetBillDetailsIndmode(ByVal dFrom As Date, ByVal dTo As Date, ByVal sPtNo As String, ByVal sPtName As String, ByVal sBillNo As String, ByVal sBillType As String, ByVal sType As String, ByVal sFlag As String, ByVal sDoctor As String, ByVal sFlag2 As String) As DataTable
            Dim sPatient As String = FilterValue(sPtNo)
            Dim sBlType As String = If(sBillType, "").Trim
            If sBlType.ToUpper = "SEL" Then sBlType = ""
            Return objDb.GetDataTable(
                "SELECT R.RID_RECVDDATE, R.RIC_STATUS AS REIMB_STATUS, R.BILLNO, R.RI_NO, R.PT_NO," &
                " NVL(P.PTC_PTNAME, '') AS PTC_PTNAME, TO_CHAR(R.BILLDATE, 'DD/MM/YYYY') AS BILLDATE, R.BLTYPE," &
                " D.DOC_NAME, NVL(R.CREDIT, 0) AS CREDIT, R.BILLSLNO, R.RIC_SLNO" &
                " FROM INS_REIMBURSEMENT R" &
                " LEFT JOIN PATIENT P ON P.PT_NO = R.PT_NO" &
                " LEFT JOIN DOCTOR D ON D.DO_CODE = R.DO_CODE" &
                " WHERE DATE(R.RID_RECVDDATE) BETWEEN @FDATE AND @TDATE" &
                " AND (@PTNO = '' OR R.PT_NO = @PTNO)" &
                " AND (@PTNAME = '' OR UPPER(P.PTC_PTNAME) LIKE '%' || UPPER(@PTNAME) || '%')" &
                " AND (@BILLNO = '' OR R.BILLNO = @BILLNO)" &
                " AND (@BLTYPE = '' OR R.BLTYPE = @BLTYPE)" &
                " AND (@DOCTOR = '' OR R.DO_CODE = @DOCTOR)" &
                " ORDER BY R.RID_RECVDDATE DESC, R.RIC_SLNO DESC",
                New MySqlParameter("@FDATE", dFrom.Date), New MySqlParameter("@TDATE", dTo.Date),
                New MySqlParameter("@PTNO", sPatient), New MySqlParameter("@PTNAME", If(sPtName, "").Trim),
                New MySqlParameter("@BILLNO", If(sBillNo, "").Trim), New MySqlParameter("@BLTYPE", sBlType),
                New MySqlParameter("@DOCTOR", If(sDoctor, "").Trim))
        End Function

    End Class

End Namespace
