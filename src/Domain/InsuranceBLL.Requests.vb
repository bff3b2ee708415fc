Imports MySqlConnector

Namespace Cylaza.Mediware.CAS.Domain

    Partial Public Class InsuranceBLL

        ''' <summary>
        ''' The procedure requests in the date range, one row per request, with the patient, TPA,
        ''' insurance and doctor names and the counts of its procedure lines by mark. The list is
        ''' chosen in this order: mode "Comp" gives the completed requests (Y), dated and filtered
        ''' by their completion date; list type "S" the sent list (S, Q, D, W, R, Y); a status with a
        ''' leading "P" the pending list (N, I, E); anything else every request. A TPA, insurance,
        ''' doctor or patient of "" or "ALL" (or Nothing) does not filter.
        ''' </summary>
        Public Function GetProcedureRequests(ByVal dFrom As Date, ByVal dTo As Date, ByVal sStatus As String, Optional ByVal sMode As String = "", Optional ByVal sTpa As String = "", Optional ByVal sInsurance As String = "", Optional ByVal sDoctor As String = "", Optional ByVal sPtNo As String = "", Optional ByVal sListType As String = "ALL") As DataTable
            Dim bCompleted As Boolean = String.Equals(sMode, "Comp", StringComparison.OrdinalIgnoreCase)
            Dim sDateColumn As String = If(bCompleted, "R.INS_COMPDATE", "R.INS_DATE")
            Dim sWhere As String = " WHERE DATE(" & sDateColumn & ") BETWEEN @FDATE AND @TDATE"
            Dim lstParams As New List(Of MySqlParameter) From {New MySqlParameter("@FDATE", dFrom.Date), New MySqlParameter("@TDATE", dTo.Date)}
            If bCompleted Then
                sWhere &= " AND R.INC_CLOSE = 'Y'"
            ElseIf String.Equals(sListType, "S", StringComparison.OrdinalIgnoreCase) Then
                sWhere &= " AND R.INC_CLOSE IN ('S', 'Q', 'D', 'W', 'R', 'Y')"
            ElseIf sStatus IsNot Nothing AndAlso sStatus.StartsWith("P", StringComparison.OrdinalIgnoreCase) Then
                sWhere &= " AND R.INC_CLOSE IN ('N', 'I', 'E')"
            End If
            Dim dicFilters As New Dictionary(Of String, String) From {{"TP_CODE", sTpa}, {"IN_CODE", sInsurance}, {"DO_CODE", sDoctor}, {"PT_NO", sPtNo}}
            For Each kvFilter As KeyValuePair(Of String, String) In dicFilters
                Dim sValue As String = FilterValue(kvFilter.Value)
                If sValue <> "" Then
                    sWhere &= " AND R." & kvFilter.Key & " = @" & kvFilter.Key
                    lstParams.Add(New MySqlParameter("@" & kvFilter.Key, sValue))
                End If
            Next
            Return objDb.GetDataTable(
                "SELECT R.INC_SLNO, R.INS_POLICYNO, R.PT_NO AS PatientNo, P.PTC_PTNAME, P.PTC_PTNAME AS PatientName," &
                " P.PTC_TITLE AS SalDesc, P.PTC_PHOTO AS PATIENTPHOTO, NVL(P.PTC_SEX, 'O') AS Sex," &
                " AG.YEARAGE AS YearAge, AG.MONTHAGE AS MonthAge, AG.DAYAGE AS DayAge," &
                " R.INS_VIPTYPE AS PType, R.INS_IPOP AS IPOP, T.TPC_NAME AS TPA_NAME, I.INC_DESC, D.DOC_NAME," &
                " TO_CHAR(" & sDateColumn & ", 'DD-MON-YYYY') AS INS_DATE, TO_CHAR(R.INS_SENDDATE, 'DD-MON-YYYY') AS INS_SENDDATE," &
                " R.INS_PRIORITY, R.INC_CLOSE, R.IQC_QUERYASKTO, R.INN_RESUBCOUNT, R.INS_CLAIMFORM AS sfilepath," &
                " (SELECT MAX(F.IDC_FILEPATH) FROM INS_DOCUMENT F WHERE F.IDC_REFSLNO = R.INC_SLNO AND F.IDC_DOCTYPE = 'Procedure') AS apprfilepath," &
                " NVL(L.APPROVED, 0) AS APPROVED, NVL(L.REJECTED, 0) AS REJECTED, NVL(L.PENDING, 0) AS PENDING," &
                " NVL(L.NOTREQUIRED, 0) AS NOTREQUIRED, NVL(L.TOTAL, 0) AS TOTAL" &
                " FROM INS_PROCEDURE_REQUEST R" &
                " LEFT JOIN PATIENT P ON P.PT_NO = R.PT_NO LEFT JOIN PATIENT_AGE AG ON AG.PT_NO = R.PT_NO" &
                " LEFT JOIN TPA T ON T.TP_CODE = R.TP_CODE" &
                " LEFT JOIN INSURANCE_COMPANY I ON I.IN_CODE = R.IN_CODE" &
                " LEFT JOIN DOCTOR D ON D.DO_CODE = R.DO_CODE" &
                " LEFT JOIN (SELECT INC_SLNO, SUM(DECODE(INS_MARK, 'Y', 1, 0)) AS APPROVED, SUM(DECODE(INS_MARK, 'R', 1, 0)) AS REJECTED," &
                " SUM(DECODE(INS_MARK, 'N', 1, 0)) AS PENDING, SUM(DECODE(INS_MARK, 'X', 1, 0)) AS NOTREQUIRED, COUNT(*) AS TOTAL" &
                " FROM INS_PROCEDURE_LINE GROUP BY INC_SLNO) L ON L.INC_SLNO = R.INC_SLNO" &
                sWhere & " ORDER BY " & sDateColumn & ", R.INC_SLNO",
                lstParams.ToArray())
        End Function

        ''' <summary>
        ''' The procedure lines of one request: mark (INS_MARK) and its name (Status), net amount
        ''' after the discount per cent, and the approval details. sStatus is "", "ALL" or Nothing
        ''' for every line, or a comma list of marks such as "Y,N,R". sFlag is accepted as the
        ''' callers pass it.
        ''' </summary>
        Public Function GetProcedureDetails(ByVal sIncSlno As String, ByVal sStatus As String, Optional ByVal sFlag As String = "") As DataTable
            Dim sMarks As String = If(sStatus, "").Replace(" ", "").ToUpper
            Return objDb.GetDataTable(
                "SELECT PDC_DESC, PRN_QTY, SCN_OPRATE, SCN_DISCOUNTPER," &
                " ROUND(PRN_QTY * SCN_OPRATE * (100 - NVL(SCN_DISCOUNTPER, 0)) / 100, 2) AS NetAmnt, INS_MARK," &
                " DECODE(INS_MARK, 'Y', 'Approved', 'N', 'Pending', 'R', 'Rejected', 'X', 'Not Required') AS Status," &
                " TO_CHAR(INS_APPDATE, 'DD-MON-YYYY') AS INS_APPDATE, INS_APPCODE AS approvalcode," &
                " TO_CHAR(INS_EXPDATE, 'DD-MON-YYYY') AS INS_EXPDATE, INS_REMARKS AS procremarks" &
                " FROM INS_PROCEDURE_LINE WHERE INC_SLNO = @SLNO" &
                " AND (@MARKS IN ('', 'ALL') OR FIND_IN_SET(INS_MARK, @MARKS) > 0) ORDER BY PRN_SLNO",
                New MySqlParameter("@SLNO", sIncSlno), New MySqlParameter("@MARKS", sMarks))
        End Function

        ''' <summary>
        ''' The procedure lines of one request with their approval details, as GetProcedureDetails.
        ''' </summary>
        Public Function GetProcedureDetails_pro(ByVal sIncSlno As String, ByVal sStatus As String, ByVal sFlag As String) As DataTable
            Return GetProcedureDetails(sIncSlno, sStatus, sFlag)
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
