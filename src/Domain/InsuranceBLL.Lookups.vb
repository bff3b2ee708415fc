Imports MySqlConnector

Namespace Cylaza.Mediware.CAS.Domain

    ''' <summary>
    ''' The look-up lists. A search word arrives in one of three forms (see each member): raw as
    ''' typed, upper-cased, or upper-cased with its quotes doubled for a SQL literal; the doubling
    ''' is undone here, since every word reaches the SQL as a parameter. A missing word (Nothing)
    ''' or "" matches every row.
    ''' </summary>
    Partial Public Class InsuranceBLL

        ''' <summary>
        ''' The payers whose name holds the word (upper-cased, quotes doubled): TPAs (TYPE 'T') and
        ''' the insurance companies billed without a TPA (TYPE 'I').
        ''' </summary>
        Public Function GetTPA(ByVal sWord As String) As DataTable
            Return objDb.GetDataTable(
                "SELECT TPC_NAME AS NAME, TP_CODE AS CODE, TPC_PAYER AS PAYER, 'T' AS TYPE FROM TPA" &
                " WHERE UPPER(TPC_NAME) LIKE '%' || @WORD || '%'" &
                " UNION ALL" &
                " SELECT INC_DESC, IN_CODE, INC_PAYER, 'I' FROM INSURANCE_COMPANY" &
                " WHERE TP_CODE IS NULL AND UPPER(INC_DESC) LIKE '%' || @WORD || '%'" &
                " ORDER BY NAME",
                New MySqlParameter("@WORD", sWord.Replace("''", "'")))
        End Function

        ''' <summary>
        ''' The TPAs whose name holds the raw word, with the TPA's scheme.
        ''' </summary>
        Public Function GetTPAName(ByVal sWord As String) As DataTable
            Return objDb.GetDataTable(
                "SELECT T.TP_CODE AS TPACode, T.TPC_NAME AS TPAName, S.SCC_DESC AS SCHEME, T.SC_CODE AS TPASchemeCode" &
                " FROM TPA T LEFT JOIN SCHEME S ON S.SC_CODE = T.SC_CODE" &
                " WHERE UPPER(T.TPC_NAME) LIKE '%' || UPPER(@WORD) || '%' ORDER BY T.TPC_NAME",
                New MySqlParameter("@WORD", If(sWord, "")))
        End Function

        ''' <summary>
        ''' The rejection categories whose description holds the word (upper-cased, quotes doubled).
        ''' </summary>
        Public Function GetRejCat(ByVal sWord As String) As DataTable
            Return objDb.GetDataTable(
                "SELECT RSC_DESC, RS_CODE FROM REJECTION_CATEGORY WHERE UPPER(RSC_DESC) LIKE '%' || @WORD || '%' ORDER BY RSC_DESC",
                New MySqlParameter("@WORD", sWord.Replace("''", "'")))
        End Function

        ''' <summary>
        ''' The insurance companies whose name holds the word (upper-cased, quotes doubled), of the
        ''' TPA when a TPA code is given. With sTopUp "Y" only the companies that sell top-up cover,
        ''' other than sInCode (the patient's main insurance). TYPE is 'H' for the hospital's own
        ''' insurance and 'I' for the others; Validnreq is 'Y' when the card needs online validation.
        ''' </summary>
        Public Function GetInsuranceList(ByVal sTpaCode As String, ByVal sWord As String, Optional ByVal sTopUp As String = "", Optional ByVal sInCode As String = "") As DataTable
            Return objDb.GetDataTable(
                "SELECT INC_DESC AS NAME, IN_CODE AS CODE, INC_PAYER AS PAYER, NVL(INC_TYPE, 'I') AS TYPE," &
                " NVL(INC_VALIDNREQ, 'N') AS Validnreq, INC_MEMIDFORMAT AS inc_memidformat" &
                " FROM INSURANCE_COMPANY" &
                " WHERE UPPER(INC_DESC) LIKE '%' || @WORD || '%'" &
                " AND (@TPA = '' OR TP_CODE = @TPA)" &
                " AND (@TOPUP <> 'Y' OR (INC_TOPUP = 'Y' AND IN_CODE <> @INCODE))" &
                " ORDER BY INC_DESC",
                New MySqlParameter("@WORD", sWord.Replace("''", "'")),
                New MySqlParameter("@TPA", If(sTpaCode, "")),
                New MySqlParameter("@TOPUP", If(sTopUp, "")),
                New MySqlParameter("@INCODE", If(sInCode, "")))
        End Function

        ''' <summary>
        ''' The policies whose name holds the word (upper-cased, quotes doubled), of the insurance
        ''' company, of the TPA (through the company) and of the scheme, each when given, with the
        ''' policy's scheme.
        ''' </summary>
        Public Function GetPolicy(ByVal sInsCode As String, ByVal sTpaCode As String, ByVal sWord As String, ByVal sSchemeCode As String) As DataTable
            Return objDb.GetDataTable(
                "SELECT P.POC_NAME, P.PO_CODE, P.POC_TYPE, S.SCC_DESC, P.SC_CODE, S.SCC_VALIDATEDEPTMAXLIMIT, S.SCN_VALIDITYDAYS" &
                " FROM POLICY P LEFT JOIN INSURANCE_COMPANY I ON I.IN_CODE = P.IN_CODE" &
                " LEFT JOIN SCHEME S ON S.SC_CODE = P.SC_CODE" &
                " WHERE UPPER(P.POC_NAME) LIKE '%' || @WORD || '%'" &
                " AND (@INSCODE = '' OR P.IN_CODE = @INSCODE)" &
                " AND (@TPA = '' OR I.TP_CODE = @TPA)" &
                " AND (@SCHEME = '' OR P.SC_CODE = @SCHEME)" &
                " ORDER BY P.POC_NAME",
                New MySqlParameter("@WORD", sWord.Replace("''", "'")),
                New MySqlParameter("@INSCODE", If(sInsCode, "")),
                New MySqlParameter("@TPA", If(sTpaCode, "")),
                New MySqlParameter("@SCHEME", If(sSchemeCode, "")))
        End Function

        ''' <summary>
        ''' The hospital's customers whose name holds the word (upper-cased, quotes doubled), of the
        ''' customer type when one is given.
        ''' </summary>
        Public Function GetCustomer(ByVal sWord As String, ByVal sHoCode As String, ByVal sCustType As String) As DataTable
            Return objDb.GetDataTable(
                "SELECT CU_CODE, CUC_NAME, CUC_BLACKLISTED FROM CUSTOMER" &
                " WHERE HO_CODE = @HOCODE AND (@CUSTTYPE = '' OR CUC_TYPE = @CUSTTYPE)" &
                " AND UPPER(CUC_NAME) LIKE '%' || @WORD || '%' ORDER BY CUC_NAME",
                New MySqlParameter("@WORD", sWord.Replace("''", "'")),
                New MySqlParameter("@HOCODE", If(sHoCode, "")),
                New MySqlParameter("@CUSTTYPE", If(sCustType, "")))
        End Function

        ''' <summary>
        ''' The beds whose number holds the raw word.
        ''' </summary>
        Public Function GetBedDetails(ByVal sWord As String) As DataTable
            Return objDb.GetDataTable(
                "SELECT BDC_NO, BD_CODE FROM BED WHERE UPPER(BDC_NO) LIKE '%' || UPPER(@WORD) || '%' ORDER BY BDC_NO",
                New MySqlParameter("@WORD", If(sWord, "")))
        End Function

        ''' <summary>
        ''' The beds whose number holds the raw word that the given patient is in; none when the
        ''' patient number is empty or missing.
        ''' </summary>
        Public Function GetBedDetails(ByVal sWord As String, ByVal sPtNo As String) As DataTable
            Return objDb.GetDataTable(
                "SELECT BDC_NO, BD_CODE FROM BED WHERE UPPER(BDC_NO) LIKE '%' || UPPER(@WORD) || '%'" &
                " AND PT_NO = @PTNO ORDER BY BDC_NO",
                New MySqlParameter("@WORD", If(sWord, "")),
                New MySqlParameter("@PTNO", If(sPtNo, "").Trim))
        End Function

        ''' <summary>
        ''' The diagnoses of an admission (sPatType "IP", by IP number) or else of an out-patient
        ''' visit (by visit serial), of the doctor and the patient when given, in the order entered.
        ''' STATUS is 1 for the primary diagnosis.
        ''' </summary>
        Public Function GetNSDiagnosisList(ByVal sDoCode As String, ByVal sVisitSlno As String, ByVal sPatType As String, ByVal sIpNo As String, ByVal sPtNo As String) As DataTable
            Return objDb.GetDataTable(
                "SELECT D.DOC_NAME AS DOCNAME, G.PDC_DIAGNOSIS AS DIAGNOSIS, G.ICD_CODE, G.PDN_STATUS AS STATUS" &
                " FROM PATIENT_DIAGNOSIS G LEFT JOIN DOCTOR D ON D.DO_CODE = G.DO_CODE" &
                " WHERE (CASE WHEN @PATTYPE = 'IP' THEN G.IP_NO ELSE G.VSC_SLNO END) = (CASE WHEN @PATTYPE = 'IP' THEN @IPNO ELSE @VISIT END)" &
                " AND (@DOCODE = '' OR G.DO_CODE = @DOCODE)" &
                " AND (@PTNO = '' OR G.PT_NO = @PTNO)" &
                " ORDER BY G.PD_SLNO",
                New MySqlParameter("@PATTYPE", If(sPatType, "")),
                New MySqlParameter("@IPNO", If(sIpNo, "")),
                New MySqlParameter("@VISIT", If(sVisitSlno, "")),
                New MySqlParameter("@DOCODE", If(sDoCode, "")),
                New MySqlParameter("@PTNO", FilterValue(sPtNo)))
        End Function

        ''' <summary>
        ''' The insurance companies whose name holds the word (upper-cased, quotes as typed).
        ''' </summary>
        Public Function GetInsuranceName(ByVal sWord As String) As DataTable
            Return objDb.GetDataTable(
                "SELECT INC_DESC AS inc_desc, IN_CODE AS in_code FROM INSURANCE_COMPANY" &
                " WHERE UPPER(INC_DESC) LIKE '%' || @WORD || '%' ORDER BY INC_DESC",
                New MySqlParameter("@WORD", If(sWord, "")))
        End Function

        ''' <summary>
        ''' The insurances that the given patient holds, none without a patient number. INS_SLNO
        ''' comes back as text (the page compares it with a string); IND_PTO, the end of cover, as
        ''' dd/MM/yyyy text. The second parameter is accepted as the caller passes it ("").
        ''' </summary>
        Public Function LoadInsuranceDetails(ByVal sPtNo As String, ByVal sInsSlno As String) As DataTable
            Return objDb.GetDataTable(
                "SELECT CAST(N.INS_SLNO AS VARCHAR(10)) AS INS_SLNO, T.TPC_NAME AS TPANAME, I.INC_DESC AS INSCOMPANY," &
                " P.POC_NAME AS POLICYNAME, N.INS_POLICYNO, TO_CHAR(N.IND_PTO, 'DD/MM/YYYY') AS IND_PTO" &
                " FROM PATIENT_INSURANCE N LEFT JOIN TPA T ON T.TP_CODE = N.TP_CODE" &
                " LEFT JOIN INSURANCE_COMPANY I ON I.IN_CODE = N.IN_CODE LEFT JOIN POLICY P ON P.PO_CODE = N.PO_CODE" &
                " WHERE N.PT_NO = @PTNO ORDER BY N.INS_SLNO",
                New MySqlParameter("@PTNO", If(sPtNo, "").Trim))
        End Function

        ''' <summary>
        ''' The rejection codes of the type and status, filtered by sCondition, a WHERE fragment on
        ''' RJC_CODE that the page builds whole.
        ''' </summary>
        Public Function RejectionCategoryofBillsettlement(ByVal sType As String, ByVal sStatus As String, ByVal sCondition As String) As DataTable
            Return objDb.GetDataTable(
                "SELECT RJC_CODE AS Code, RJC_DESC AS Description FROM REJECTION_CODE" &
                " WHERE RJC_TYPE = @TYPE AND RJC_STATUS = @STATUS AND (" & sCondition & ") ORDER BY RJC_CODE",
                New MySqlParameter("@TYPE", sType),
                New MySqlParameter("@STATUS", sStatus))
        End Function

        ''' <summary>
        ''' The relations (of a patient to the insured) whose name holds the raw word.
        ''' </summary>
        Public Function GetRelation(ByVal sWord As String) As DataTable
            Return objDb.GetDataTable(
                "SELECT REC_DESC, RE_CODE FROM RELATION WHERE UPPER(REC_DESC) LIKE '%' || UPPER(@WORD) || '%' ORDER BY REC_DESC",
                New MySqlParameter("@WORD", If(sWord, "")))
        End Function

        ''' <summary>
        ''' The patients whose number holds the raw word; the birth date as dd/MM/yyyy text.
        ''' </summary>
        Public Function GetPatient(ByVal sWord As String) As DataTable
            Return objDb.GetDataTable(
                "SELECT PT_NO, PTC_PTNAME, PTC_SEX, TO_CHAR(PTD_DOB, 'DD/MM/YYYY') AS PTD_DOB FROM PATIENT" &
                " WHERE UPPER(PT_NO) LIKE '%' || UPPER(@WORD) || '%' ORDER BY PT_NO",
                New MySqlParameter("@WORD", If(sWord, "")))
        End Function

        ''' <summary>
        ''' The hospital's doctors whose name holds the raw word, of the speciality when given.
        ''' </summary>
        Public Function GetDoctors(ByVal sWord As String, ByVal sSpCode As String, ByVal sHoCode As String) As DataTable
            Return objDb.GetDataTable(
                "SELECT DOC_NAME AS DOCNAME, DO_CODE AS DOCODE FROM DOCTOR" &
                " WHERE HO_CODE = @HOCODE AND (@SPCODE = '' OR SP_CODE = @SPCODE)" &
                " AND UPPER(DOC_NAME) LIKE '%' || UPPER(@WORD) || '%' ORDER BY DOC_NAME",
                New MySqlParameter("@WORD", If(sWord, "")),
                New MySqlParameter("@SPCODE", If(sSpCode, "")),
                New MySqlParameter("@HOCODE", If(sHoCode, "")))
        End Function

        ''' <summary>
        ''' The specialities whose name holds the raw word.
        ''' </summary>
        Public Function GetSpeciality(ByVal sWord As String) As DataTable
            Return objDb.GetDataTable(
                "SELECT SPC_DESC AS Descr, SP_CODE AS code FROM SPECIALITY WHERE UPPER(SPC_DESC) LIKE '%' || UPPER(@WORD) || '%' ORDER BY SPC_DESC",
                New MySqlParameter("@WORD", If(sWord, "")))
        End Function

        ''' <summary>
        ''' The discount authorities whose name holds the raw word.
        ''' </summary>
        Public Function LoadDiscountAuthority(ByVal sWord As String) As DataTable
            Return objDb.GetDataTable(
                "SELECT DAC_DESC, DA_CODE FROM DISCOUNT_AUTHORITY WHERE UPPER(DAC_DESC) LIKE '%' || UPPER(@WORD) || '%' ORDER BY DAC_DESC",
                New MySqlParameter("@WORD", If(sWord, "")))
        End Function

        ''' <summary>
        ''' The discount categories whose name holds the raw word.
        ''' </summary>
        Public Function LoadDiscountCategory(ByVal sWord As String) As DataTable
            Return objDb.GetDataTable(
                "SELECT DCC_DESC, DC_CODE FROM DISCOUNT_CATEGORY WHERE UPPER(DCC_DESC) LIKE '%' || UPPER(@WORD) || '%' ORDER BY DCC_DESC",
                New MySqlParameter("@WORD", If(sWord, "")))
        End Function

    End Class

End Namespace
