''' <summary>
''' The look-up lists, through HTTP. Each test starts from the same known rows: the look-up tables
''' are emptied and the shared masters lose their LK* rows, then the set below is put in.
''' </summary>
Public Class LookupTests

    Private Const Red As String = "<span style='color:red'>"

    ''' <summary>
    ''' xUnit builds a new instance of the class for every test, so this constructor runs before
    ''' each one. Rows that a test adds or changes (MNEC+9, LKR4, LKT3, the renamed LKI2) are
    ''' therefore wiped before the next test starts.
    ''' </summary>
    Public Sub New()
        ' These tables are emptied whole before the inserts below. The tables further down are
        ' only pruned, so any rows in them that lack the LK prefix stay in place.
        For Each table As String In {"SCHEME", "INS_ORGANISATION", "PATIENT_INSURANCE", "REJECTION_CATEGORY", "REJECTION_CODE",
                                     "CUSTOMER", "BED", "PATIENT_DIAGNOSIS", "RELATION", "SPECIALITY", "DISCOUNT_AUTHORITY", "DISCOUNT_CATEGORY"}
            Execute("DELETE FROM " & table)
        Next
        ' Only LK-prefixed codes are removed, so other rows in TPA, INSURANCE_COMPANY, POLICY and
        ' DOCTOR survive. The assertions single out the rows put in below by their LK codes and by
        ' search words they share.
        Execute("DELETE FROM TPA WHERE TP_CODE LIKE 'LK%'")
        Execute("DELETE FROM INSURANCE_COMPANY WHERE IN_CODE LIKE 'LK%'")
        Execute("DELETE FROM POLICY WHERE PO_CODE LIKE 'LK%'")
        Execute("DELETE FROM DOCTOR WHERE DO_CODE LIKE 'LK%'")
        ' The three patient numbers are fixed because later requests name them directly, and one
        ' request gives 77701 without its leading zeros.
        Execute("DELETE FROM PATIENT WHERE PT_NO IN ('0000077701', '0000077702', '0000077703')")

        ' In each scheme row the third and fourth values reach the policy callbacks unchanged.
        ' LKP1 on LKS1 yields 'Zorvex Gold','LKS1','Y','30'. LKS3 lacks the word 'zorvex', so it
        ' is the row GetScheme must leave out.
        Execute("INSERT INTO SCHEME VALUES ('LKS1', 'Zorvex Gold', 'Y', 30), ('LKS2', 'Zorvex Silver', 'N', 15), ('LKS3', 'Plain Scheme', NULL, NULL)")
        ' LKT2 has no scheme, so GetTPAName passes '' for both scheme arguments. 'Alpha Zorvex'
        ' sorts before 'Zorvex Care', which the ordering check relies on.
        Execute("INSERT INTO TPA (TP_CODE, TPC_NAME, TPC_PAYER, SC_CODE) VALUES ('LKT1', 'Zorvex Care', 'PY-T1', 'LKS1'), ('LKT2', 'Alpha Zorvex', 'PY-T2', NULL)")
        ' LKI1 and LKI2 hang under LKT1, LKI5 under LKT2, and the type-H rows LKI3 and LKI4 have
        ' no TPA. Only LKI1 has the validation flag and member-ID format, giving 'Y','999-9999';
        ' the others give 'N',''. Only LKI1 and LKI2 are marked as top-up.
        Execute("INSERT INTO INSURANCE_COMPANY (IN_CODE, INC_DESC, TP_CODE, INC_PAYER, INC_TYPE, INC_VALIDNREQ, INC_MEMIDFORMAT, INC_TOPUP) VALUES" &
                " ('LKI1', 'Zorvex Life', 'LKT1', 'PY-I1', NULL, 'Y', '999-9999', 'Y')," &
                " ('LKI2', 'Zorvex Health', 'LKT1', 'PY-I2', NULL, NULL, NULL, 'Y')," &
                " ('LKI3', 'Zorvex Hospital Plan', NULL, 'PY-I3', 'H', NULL, NULL, NULL)," &
                " ('LKI4', 'Zorvex Staff Cover', NULL, NULL, 'H', NULL, NULL, NULL)," &
                " ('LKI5', 'Zorvex Mutual', 'LKT2', NULL, NULL, NULL, NULL, NULL)")
        ' LKP1 and LKP2 belong to LKI1, which sits under LKT1. LKP3 belongs to LKI5 and has no
        ' scheme, so it yields four empty strings in the scheme-aware callback.
        Execute("INSERT INTO POLICY (PO_CODE, POC_NAME, IN_CODE, POC_TYPE, SC_CODE) VALUES ('LKP1', 'Zorvex Prime', 'LKI1', 'CORP', 'LKS1')," &
                " ('LKP2', 'Zorvex Basic', 'LKI1', 'INDV', 'LKS2'), ('LKP3', 'Zorvex Extra', 'LKI5', 'CORP', NULL)")
        Execute("INSERT INTO SPECIALITY VALUES ('LKSP1', 'Cardiology'), ('LKSP2', 'Cardiac Surgery'), ('LKSP3', 'Dermatology')")
        ' LKD3 shares speciality LKSP1 with LKD1 but sits at hospital '02'. This lets one row show
        ' both the hospital filter and the speciality filter.
        Execute("INSERT INTO DOCTOR (DO_CODE, DOC_NAME, HO_CODE, SP_CODE) VALUES ('LKD1', 'Dr Quilla Stone', '01', 'LKSP1')," &
                " ('LKD2', 'Dr Quilla Reed', '01', 'LKSP2'), ('LKD3', 'Dr Quilla Far', '02', 'LKSP1')")
        ' Only LKC1 carries 'Y' in the fourth column, making it the one blacklisted row. LKC3 is
        ' at hospital '02', and LKC4 is the only AGNT type.
        Execute("INSERT INTO CUSTOMER VALUES ('LKC1', 'Quorra Trading', 'CORP', 'Y', '01'), ('LKC2', 'Quorra Foods', 'CORP', NULL, '01')," &
                " ('LKC3', 'Quorra Far', 'CORP', NULL, '02'), ('LKC4', 'Quorra Agents', 'AGNT', 'N', '01')")
        ' The birth date goes in as a parameter. New Date(1980, 3, 5) is 5 March, and FillPatient
        ' later shows it as '05/03/1980', day first.
        Execute("INSERT INTO PATIENT (PT_NO, PTC_PTNAME, PTC_SEX, PTD_DOB) VALUES ('0000077701', 'quinn abbot', 'M', @p0)," &
                " ('0000077702', 'rhea moss', 'F', NULL), ('0000077703', 'no cover', 'M', NULL)", New Date(1980, 3, 5))
        ' A bed and an attendant's bed for the first patient.
        Execute("INSERT INTO BED VALUES ('LKB1', 'W1-101', '0000077701'), ('LKB2', 'W1-102', '0000077701'), ('LKB3', 'W2-101', '0000077702'), ('LKB4', 'W3-101', NULL)")
        ' Serial 1 is fully populated and serial 2 has only a company. Serial 3 belongs to the
        ' second patient, so patient 0000077703 has no insurance at all. The end date 31 January
        ' 2027 is expected back as '31/01/2027'.
        Execute("INSERT INTO PATIENT_INSURANCE VALUES (1, '0000077701', 'LKT1', 'LKI1', 'LKP1', 'card-001', NULL, @p0)," &
                " (2, '0000077701', NULL, 'LKI2', NULL, NULL, NULL, NULL), (3, '0000077702', 'LKT2', 'LKI5', 'LKP3', 'X9', NULL, NULL)", New Date(2027, 1, 31))
        Execute("INSERT INTO REJECTION_CATEGORY VALUES ('LKR1', 'Medical necessity'), ('LKR2', 'Medical coding'), ('LKR3', 'Eligibility')")
        ' Columns run code, description, type and status. Only MNEC-001 and MNEC-002 are both type
        ' D and status S. MNEC-003 fails on status, MNEC-004 fails on type, and CODE-01 does not
        ' contain 'mnec'.
        Execute("INSERT INTO REJECTION_CODE VALUES ('MNEC-001', 'Not medically necessary', 'D', 'S'), ('MNEC-002', 'Not indicated', 'D', 'S')," &
                " ('MNEC-003', 'Held', 'D', 'X'), ('MNEC-004', 'Other type', 'A', 'S'), ('CODE-01', 'Coding', 'D', 'S')")
        ' Only serials 1 and 2 pair visit V100, doctor LKD1 and patient 0000077701. Serial 3 has
        ' another doctor, serial 4 has an IP number instead of a visit and a NULL rank, and serial
        ' 5 belongs to another patient. Ranks 1 and 2 come out as Primary and Secondary.
        Execute("INSERT INTO PATIENT_DIAGNOSIS VALUES (1, '0000077701', 'V100', NULL, 'LKD1', 'Hypertension', 'I10', 1)," &
                " (2, '0000077701', 'V100', NULL, 'LKD1', 'Diabetes & more', 'E11', 2), (3, '0000077701', 'V100', NULL, 'LKD2', 'Asthma', 'J45', 1)," &
                " (4, '0000077701', NULL, 'IP55', 'LKD1', 'Pneumonia', 'J18', NULL), (5, '0000077702', 'V100', NULL, 'LKD1', 'Fracture', 'S52', 1)")
        ' The LKR codes repeat those in REJECTION_CATEGORY, but the two tables are separate
        ' look-ups.
        Execute("INSERT INTO RELATION VALUES ('LKR1', 'Son'), ('LKR2', 'Grandson'), ('LKR3', 'Mother')")
        Execute("INSERT INTO DISCOUNT_AUTHORITY VALUES ('LKA1', 'Medical Director'), ('LKA2', 'Finance Director'), ('LKA3', 'Cashier')")
        Execute("INSERT INTO DISCOUNT_CATEGORY VALUES ('LKG1', 'Staff Family'), ('LKG2', 'Staff Self'), ('LKG3', 'VIP')")
        Execute("INSERT INTO INS_ORGANISATION VALUES ('LKO1', 'Zorvex Union'), ('LKO2', 'Zorvex Guild'), ('LKO3', 'Other Body')")
    End Sub

    ' ---- TPAs ----

    <Fact>
    Public Sub GetTPAListsTheMatchingTpasButNotInsurersPaidDirectly()
        ' The word is typed in lower case while the names are stored capitalised, so the match
        ' does not depend on case.
        Dim html As String = GetPage("ReqType=INS-GetTPA&Word=zorvex")
        ' The highlight echoes the word as typed ('zorvex'), not as stored. Each expected string
        ' is built with Red for this reason.
        Assert.Contains("onclick=""javascript:InsertTPA('Alpha Zorvex','LKT2');"">Alpha " & Red & "zorvex</span></a></li>", html)
        Assert.Contains("InsertTPA('Zorvex Care','LKT1');"">" & Red & "zorvex</span> Care</a>", html)
        ' Zorvex Hospital Plan (no TPA) is a payer of type I, left out of the TPA list.
        Assert.DoesNotContain("Hospital Plan", html)
        ' Alpha Zorvex must come before Zorvex Care, which fixes the list order by name.
        Assert.True(html.IndexOf("Alpha Zorvex") < html.IndexOf("Zorvex Care"))
        ' With no match the page returns an empty string rather than a message. Other lists below
        ' answer with text instead.
        Assert.Equal("", GetPage("ReqType=INS-GetTPA&Word=nomatchqq"))
    End Sub

    <Fact>
    Public Sub GetTPAwithpayerPassesThePayer()
        ' An upper-case word comes back highlighted in upper case. The second argument is the
        ' payer column (PY-T2), not the TPA code.
        Dim html As String = GetPage("ReqType=INS-GetTPAwithpayer&Word=ZORVEX")
        Assert.Contains("InsertTPAPayer('Alpha Zorvex','PY-T2');"">Alpha " & Red & "ZORVEX</span>", html)
        Assert.Contains("InsertTPAPayer('Zorvex Care','PY-T1');", html)
    End Sub

    <Fact>
    Public Sub GetTPAForChartListsTheMatchingTpas()
        ' A partial word highlights only the matched prefix, leaving 'ex' outside the span.
        Dim html As String = GetPage("ReqType=INS-GetTPAForChart&Word=zorv")
        Assert.Contains("InsertTPAForChart('Alpha Zorvex','LKT2');"">Alpha " & Red & "zorv</span>ex</a>", html)
        Assert.Contains("InsertTPAForChart('Zorvex Care','LKT1');", html)
    End Sub

    <Fact>
    Public Sub GetTPANameGivesTheTpaWithItsSchemeForEitherCallback()
        ' With TopUp=N the callback is InsertTPAName, taking the code first, then the name, the
        ' scheme name and the scheme code. TopUp=Y switches to InsertTPANametop with the same
        ' arguments.
        Dim html As String = GetPage("ReqType=INS_GetTPAName&sWord=zorvex&TopUp=N")
        Assert.Contains("<li><a href=""javascript:InsertTPAName('LKT2','Alpha Zorvex','','');"">Alpha " & Red & "zorvex</span></a></li>", html)
        Assert.Contains("javascript:InsertTPAName('LKT1','Zorvex Care','Zorvex Gold','LKS1');", html)
        html = GetPage("ReqType=INS_GetTPAName&sWord=zorvex&TopUp=Y")
        Assert.Contains("javascript:InsertTPANametop('LKT1','Zorvex Care','Zorvex Gold','LKS1');", html)
        Assert.Contains("javascript:InsertTPANametop('LKT2','Alpha Zorvex','','');", html)
        Assert.Equal("", GetPage("ReqType=INS_GetTPAName&sWord=nomatchqq&TopUp=N"))
    End Sub

    ' ---- Insurance companies ----

    <Fact>
    Public Sub GetInsuranceListsTheCompaniesOfTheTpa()
        ' TpaCode=LKT1 narrows the list to LKI1 and LKI2. LKI5 also contains 'zorvex' but sits
        ' under LKT2.
        Dim html As String = GetPage("ReqType=INS-GetInsurance&TpaCode=LKT1&Word=zorvex")
        Assert.Contains("InsertInsurance('Zorvex Health','LKI2');"">" & Red & "zorvex</span> Health</a>", html)
        Assert.Contains("InsertInsurance('Zorvex Life','LKI1');", html)
        Assert.DoesNotContain("Zorvex Mutual", html)
        ' Without a TPA code every company with the word is listed.
        Assert.Contains("InsertInsurance('Zorvex Mutual','LKI5');", GetPage("ReqType=INS-GetInsurance&Word=zorvex"))
        ' LKT2's only company is Zorvex Mutual, which lacks 'health', so the TPA and the word
        ' together leave nothing.
        Assert.Equal("", GetPage("ReqType=INS-GetInsurance&TpaCode=LKT2&Word=health"))
    End Sub

    <Fact>
    Public Sub GetInsuranceWithPayerPassesThePayer()
        ' As with the TPA payer list, the payer column (PY-I1, PY-I2) replaces the company code.
        Dim html As String = GetPage("ReqType=INS-GetInsuranceWithPayer&TpaCode=LKT1&Word=zor")
        Assert.Contains("InsertInsurancePayer('Zorvex Health','PY-I2');", html)
        Assert.Contains("InsertInsurancePayer('Zorvex Life','PY-I1');"">" & Red & "zor</span>vex Life</a>", html)
    End Sub

    <Fact>
    Public Sub GetInsuranceForChartListsTheCompaniesOfTheTpa()
        Dim html As String = GetPage("ReqType=INS-GetInsuranceForChart&TpaCode=LKT1&Word=zorvex")
        Assert.Contains("InsertInsuranceForChart('Zorvex Health','LKI2');"">" & Red & "zorvex</span> Health</a>", html)
        Assert.Contains("InsertInsuranceForChart('Zorvex Life','LKI1');", html)
        Assert.DoesNotContain("Mutual", html)
    End Sub

    <Fact>
    Public Sub GetInsuranceWithOnlineValidationSplitsHospitalInsuranceFromTheRest()
        ' HospInsu=Y keeps only the type-H companies, LKI3 and LKI4. Both have NULL validation
        ' flag and format, which come out as 'N' and ''.
        Dim html As String = GetPage("ReqType=INS-GetInsuranceWithOnlineValidation&Word=zorvex&TopUp=N&HospInsu=Y")
        Assert.Contains("InsertInsurance('Zorvex Hospital Plan','LKI3','N','');"">" & Red & "zorvex</span> Hospital Plan</a>", html)
        Assert.Contains("InsertInsurance('Zorvex Staff Cover','LKI4','N','');", html)
        Assert.DoesNotContain("Zorvex Life", html)

        ' HospInsu=N keeps the companies that are not type H, LKI5 included, since no TPA code is
        ' sent. Only LKI1 passes 'Y' and its member-ID format.
        html = GetPage("ReqType=INS-GetInsuranceWithOnlineValidation&Word=zorvex&TopUp=N&HospInsu=N")
        Assert.Contains("InsertInsurance('Zorvex Life','LKI1','Y','999-9999');", html)
        Assert.Contains("InsertInsurance('Zorvex Health','LKI2','N','');", html)
        Assert.Contains("InsertInsurance('Zorvex Mutual','LKI5','N','');", html)
        Assert.DoesNotContain("Hospital Plan", html)
    End Sub

    <Fact>
    Public Sub TopUpListsTheTopUpInsurersOtherThanTheMainOne()
        ' TopUp=Y keeps only LKI1 and LKI2, whose top-up column is 'Y', and switches to the
        ' InsertInsurancetop callback.
        Dim html As String = GetPage("ReqType=INS-GetInsuranceWithOnlineValidation&Word=zorvex&TopUp=Y&HospInsu=N")
        Assert.Contains("InsertInsurancetop('Zorvex Health','LKI2','N','');", html)
        Assert.Contains("InsertInsurancetop('Zorvex Life','LKI1','Y','999-9999');", html)
        Assert.DoesNotContain("Mutual", html)
        ' Incode names the main insurer, LKI1, which is then dropped from the top-up list.
        html = GetPage("ReqType=INS-GetInsuranceWithOnlineValidation&Word=zorvex&TopUp=Y&Incode=LKI1&HospInsu=N")
        Assert.Contains("InsertInsurancetop('Zorvex Health','LKI2','N','');", html)
        Assert.DoesNotContain("Zorvex Life", html)
        ' Neither type-H company has a top-up flag, so hospital insurance combined with top-up
        ' yields an empty string.
        Assert.Equal("", GetPage("ReqType=INS-GetInsuranceWithOnlineValidation&Word=zorvex&TopUp=Y&HospInsu=Y"))
    End Sub

    <Fact>
    Public Sub GetInsListListsTheCompaniesByName()
        ' The space is part of the word, so 'zorvex h' matches Health and Hospital Plan but not
        ' Life. The highlight covers the whole phrase including the space.
        Dim html As String = GetPage("ReqType=INS-GetInsList&Word=zorvex h")
        Assert.Contains("InsertInsuranceName('Zorvex Health','LKI2');"">" & Red & "zorvex h</span>ealth</a>", html)
        Assert.Contains("InsertInsuranceName('Zorvex Hospital Plan','LKI3');", html)
        Assert.DoesNotContain("Zorvex Life", html)
        Assert.Equal("", GetPage("ReqType=INS-GetInsList&Word=nomatchqq"))
    End Sub

    <Fact>
    Public Sub GetInsuranceAsTableListsTheCompaniesOfTheTpa()
        ' The table form is matched to the character, with vbLf between cells. LKI5 belongs to
        ' LKT2, so its code must not appear.
        Dim html As String = GetPage("ReqType=INS_GetInsuranceAsTable&TPA=LKT1")
        Assert.Contains("<h1>Insurance Companies</h1>", html)
        Assert.Contains("<td>Zorvex Health</td>" & vbLf & "<td  ><img src='../Img/Clear.png' style='display:none' class='PLink' data-insCode='LKI2' ></td>", html)
        Assert.Contains("data-insCode='LKI1'", html)
        Assert.DoesNotContain("LKI5", html)
        ' LKT9 has no companies. The expected message is matched exactly as the page spells it.
        Assert.Contains("No Insurace companies !", GetPage("ReqType=INS_GetInsuranceAsTable&TPA=LKT9"))
    End Sub

    ' ---- Policies ----

    <Fact>
    Public Sub GetPolicyListsThePoliciesOfTheCompany()
        ' TpaCode narrows through the company: LKI1 lies under LKT1, so its two policies are
        ' listed. The third argument is POC_TYPE.
        Dim html As String = GetPage("ReqType=INS-GetPolicy&InsCode=LKI1&Word=zorvex&TpaCode=LKT1")
        Assert.Contains("InsertPolicy('Zorvex Basic','LKP2','INDV');"">" & Red & "zorvex</span> Basic</a>", html)
        Assert.Contains("InsertPolicy('Zorvex Prime','LKP1','CORP');", html)
        Assert.DoesNotContain("Extra", html)
        ' The TPA narrows through the company: LKI1 is not LKT2's.
        Assert.Equal("", GetPage("ReqType=INS-GetPolicy&InsCode=LKI1&Word=zorvex&TpaCode=LKT2"))
    End Sub

    <Fact>
    Public Sub GetPolicyWithSchemePassesTheSchemeForEitherCallback()
        ' With InsCode=LKI1 only LKP1 and LKP2 appear. Each passes its scheme's name, code and the
        ' two scheme values, for example 'Zorvex Silver','LKS2','N','15'.
        Dim html As String = GetPage("ReqType=INS-GetPolicyWithScheme&InsCode=LKI1&Word=zorvex&TopUp=Y")
        Assert.Contains("InsertPolicytop('Zorvex Prime','LKP1','Zorvex Gold','LKS1','Y','30');"">" & Red & "zorvex</span> Prime</a>", html)
        Assert.Contains("InsertPolicytop('Zorvex Basic','LKP2','Zorvex Silver','LKS2','N','15');", html)
        ' Without InsCode every policy containing the word appears, including LKP3, whose missing
        ' scheme gives four empty strings.
        html = GetPage("ReqType=INS-GetPolicyWithScheme&Word=zorvex&TopUp=N")
        Assert.Contains("InsertPolicy('Zorvex Prime','LKP1','Zorvex Gold','LKS1','Y','30');", html)
        Assert.Contains("InsertPolicy('Zorvex Extra','LKP3','','','','');", html)
    End Sub

    <Fact>
    Public Sub GetPolicyAsTableListsThePoliciesOfTheCompany()
        ' An empty TpaCode leaves only the company filter. LKI4 has no policies and returns the
        ' same message text as the insurer table.
        Dim html As String = GetPage("ReqType=INS_GetPolicyAsTable&InsCode=LKI1&TpaCode=")
        Assert.Contains("<h1>Insurance Policy</h1>", html)
        Assert.Contains("<td>Zorvex Basic</td>" & vbLf & "<td  ><img src='../Img/Clear.png' style='display:none' class='PLink' data-insCode='LKP2' ></td>", html)
        Assert.Contains("data-insCode='LKP1'", html)
        Assert.DoesNotContain("LKP3", html)
        Assert.Contains("No Insurace companies !", GetPage("ReqType=INS_GetPolicyAsTable&InsCode=LKI4&TpaCode="))
    End Sub

    ' ---- Rejections ----

    <Fact>
    Public Sub GetCATListsTheRejectionCategories()
        Dim html As String = GetPage("ReqType=INS-GetCAT&Word=medical")
        Assert.Contains("InsertCategory('Medical coding','LKR2');"">" & Red & "medical</span> coding</a>", html)
        Assert.Contains("InsertCategory('Medical necessity','LKR1');", html)
        Assert.DoesNotContain("Eligibility", html)
        Assert.Equal("", GetPage("ReqType=INS-GetCAT&Word=nomatchqq"))
    End Sub

    <Fact>
    Public Sub GetCatCodeListsTheSettlementCodesOfTypeDAndStatusS()
        ' The word is matched against the code column, and the highlight falls on the code, not
        ' the description.
        Dim html As String = GetPage("ReqType=INS-GetCatCode&Word=mnec")
        Assert.Contains("InsertCatCode('MNEC-001','Not medically necessary');"">" & Red & "mnec</span>-001</a>", html)
        Assert.Contains("InsertCatCode('MNEC-002','Not indicated');", html)
        Assert.DoesNotContain("MNEC-003", html)
        Assert.DoesNotContain("MNEC-004", html)
        Assert.DoesNotContain("CODE-01", html)
        Assert.Equal("", GetPage("ReqType=INS-GetCatCode&Word=nomatchqq"))
        ' Signs in the word match literally.
        Execute("INSERT INTO REJECTION_CODE VALUES ('MNEC+9', 'Plus code', 'D', 'S')")
        ' The plus sign is sent URL-encoded as %2B, because a bare '+' in a query string decodes
        ' to a space.
        Assert.Contains("InsertCatCode('MNEC+9','Plus code');"">MNEC" & Red & "+9</span></a>", GetPage("ReqType=INS-GetCatCode&Word=%2B9"))
    End Sub

    ' ---- Doctors ----

    <Fact>
    Public Sub GetDoctorListsTheDoctorsOfTheSignedInHospital()
        ' The default sign-in leaves out Dr Quilla Far at hospital '02'. The second request signs
        ' in with '02', and that doctor is then listed.
        Dim html As String = GetPage("ReqType=INS-GetDoctor&Word=quilla")
        Assert.Contains("InsertDoctor('Dr Quilla Reed','LKD2');"">Dr " & Red & "quilla</span> Reed</a>", html)
        Assert.Contains("InsertDoctor('Dr Quilla Stone','LKD1');", html)
        Assert.DoesNotContain("Far", html)
        Assert.Contains("InsertDoctor('Dr Quilla Far','LKD3');", GetPage("ReqType=INS-GetDoctor&Word=quilla", SignIn("UTEST", "02")))
    End Sub

    <Fact>
    Public Sub GetDoctrListsTheDoctorsOfTheHospitalAndSpeciality()
        ' An empty spCode places no limit on speciality. LKSP1 then keeps Stone only, since Far
        ' shares the speciality but not the hospital.
        Dim html As String = GetPage("ReqType=INS-GetDoctr&Word=quilla&spCode=")
        Assert.Contains("<li><a href=""javascript:InsertDoctor('Dr Quilla Reed','LKD2');"">Dr " & Red & "quilla</span> Reed</a></li>", html)
        Assert.Contains("javascript:InsertDoctor('Dr Quilla Stone','LKD1');", html)
        Assert.DoesNotContain("Far", html)
        html = GetPage("ReqType=INS-GetDoctr&Word=quilla&spCode=LKSP1")
        Assert.Contains("Dr Quilla Stone", html)
        Assert.DoesNotContain("Reed", html)
    End Sub

    <Fact>
    Public Sub GetSpeListsTheSpecialities()
        Dim html As String = GetPage("ReqType=INS-GetSpe&Word=cardi")
        ' The two spaces before the closing parenthesis are part of the page's output, so the
        ' expected string keeps them. The same holds for the relation and discount callbacks.
        Assert.Contains("InsertSpeciality('Cardiac Surgery','LKSP2'  );"">" & Red & "cardi</span>ac Surgery</a>", html)
        Assert.Contains("InsertSpeciality('Cardiology','LKSP1'  );", html)
        Assert.DoesNotContain("Dermatology", html)
        ' Unlike most lists here, an unmatched speciality word returns a message instead of an
        ' empty string.
        Assert.Contains("No Items Found", GetPage("ReqType=INS-GetSpe&Word=nomatchqq"))
    End Sub

    ' ---- Customers ----

    <Fact>
    Public Sub GetCustomerMarksTheBlackListedOnes()
        Dim html As String = GetPage("ReqType=INS-GetCustomer&Word=quorra")
        Assert.Contains("InsertCustomer('Quorra Trading','LKC1');"">" & Red & "quorra</span> Trading<span style=", html)
        ' The blacklist tag follows the highlighted name and is matched exactly as the page writes
        ' it.
        Assert.Contains(">Black Listed<span></a></li>", html)
        Assert.Contains("InsertCustomer('Quorra Foods','LKC2');"">" & Red & "quorra</span> Foods</a></li>", html)
        Assert.Contains("InsertCustomer('Quorra Agents','LKC4');"">" & Red & "quorra</span> Agents</a></li>", html)
        ' Splitting on the text gives one more piece than there are occurrences, so this asserts
        ' that only LKC1 is marked.
        Assert.Equal(1, html.Split("Black Listed").Length - 1)
        ' Quorra Far is at hospital '02' and falls outside the default sign-in.
        Assert.DoesNotContain("Far", html)
        ' CustType=CORP drops LKC4, whose type is AGNT.
        html = GetPage("ReqType=INS-GetCustomer&Word=quorra&CustType=CORP")
        Assert.Contains("Quorra Foods", html)
        Assert.DoesNotContain("Agents", html)
        Assert.Equal("", GetPage("ReqType=INS-GetCustomer&Word=nomatchqq"))
    End Sub

    ' ---- Beds ----

    <Fact>
    Public Sub GetBedNoListsTheMatchingBeds()
        Dim html As String = GetPage("ReqType=INS-GetBedNo&Word=w1")
        Assert.Contains("InsertBed('W1-101','LKB1');"">" & Red & "w1</span>-101</a>", html)
        Assert.Contains("InsertBed('W1-102','LKB2');", html)
        Assert.DoesNotContain("W2-101", html)
        Assert.Equal("", GetPage("ReqType=INS-GetBedNo&Word=nomatchqq"))
    End Sub

    <Fact>
    Public Sub GetRespectiveBedNoWritesTheBedsOfThePatient()
        ' The whole reply is compared exactly. It holds LKB1 and LKB2, both linked to patient
        ' 0000077701, with a vbLf after each line.
        Dim html As String = GetPage("ReqType=INS_GetRespectiveBedNo&patientNo=0000077701")
        Assert.Equal("<Ul>" & vbLf &
                     "<li><a href='javascript:void(0)' onclick=""javascript:InsertBed('W1-101','LKB1');"">W1-101</a></li>" & vbLf &
                     "<li><a href='javascript:void(0)' onclick=""javascript:InsertBed('W1-102','LKB2');"">W1-102</a></li>" & vbLf &
                     "</Ul>" & vbLf, html)
        ' Patient 0000077703 has no bed, and LKB4 has no patient at all; neither case lists
        ' anything.
        Assert.Equal("", GetPage("ReqType=INS_GetRespectiveBedNo&patientNo=0000077703"))
        ' No patient: no bed, not every bed.
        Assert.Equal("", GetPage("ReqType=INS_GetRespectiveBedNo&patientNo="))
        ' A missing patientNo parameter is treated like an empty one.
        Assert.Equal("", GetPage("ReqType=INS_GetRespectiveBedNo"))
    End Sub

    ' ---- Diagnoses ----

    <Fact>
    Public Sub GetDiagnosisListWritesTheDiagnosesOfTheVisitAndDoctor()
        ' For an OP visit the rows are chosen by visit, doctor and patient, which leaves serials 1
        ' and 2.
        Dim html As String = GetPage("ReqType=INS-GetDiagnosisList&Docode=LKD1&Vsc_slno=V100&Pattype=OP&IpNo=&PtNo=0000077701")
        Assert.Contains("<td>1</td>" & vbLf & "<td>Dr Quilla Stone</td>" & vbLf & "<td>Hypertension</td>" & vbLf & "<td>I10</td>" & vbLf & "<td>Primary</td>", html)
        ' The ampersand in the stored description comes out HTML-encoded as &amp;.
        Assert.Contains("<td>2</td>" & vbLf & "<td>Dr Quilla Stone</td>" & vbLf & "<td>Diabetes &amp; more</td>" & vbLf & "<td>E11</td>" & vbLf & "<td>Secondary</td>", html)
        Assert.DoesNotContain("Asthma", html)
        Assert.DoesNotContain("Fracture", html)
        ' Without doctor and patient: every diagnosis of the visit.
        html = GetPage("ReqType=INS-GetDiagnosisList&Docode=&Vsc_slno=V100&Pattype=OP&IpNo=&PtNo=")
        Assert.Contains("Asthma", html)
        Assert.Contains("<td>4</td>", html)
    End Sub

    <Fact>
    Public Sub GetDiagnosisListOfAnAdmissionGoesByTheIpNumber()
        ' For IP the IP number IP55 chooses serial 4 instead of visit V100. Its NULL rank gives an
        ' empty cell.
        Dim html As String = GetPage("ReqType=INS-GetDiagnosisList&Docode=LKD1&Vsc_slno=V100&Pattype=IP&IpNo=IP55&PtNo=0000077701")
        Assert.Contains("<td>Pneumonia</td>" & vbLf & "<td>J18</td>" & vbLf & "<td></td>", html)
        Assert.DoesNotContain("Hypertension", html)
        ' A visit with no rows returns the message rather than an empty string.
        Assert.Contains("No Data Found !", GetPage("ReqType=INS-GetDiagnosisList&Docode=LKD1&Vsc_slno=V999&Pattype=OP&IpNo=&PtNo=0000077701"))
    End Sub

    ' ---- Patients and their insurances ----

    <Fact>
    Public Sub PatInsurancesListsTheOtherInsurancesOfThePatient()
        ' The patient number is given without leading zeros, and the first patient's insurances
        ' are still expected.
        Dim html As String = GetPage("ReqType=Ins_PatInsurances&sWord=&Pt_no=77701&Ins_Slno=")
        ' Each row lists TPA, company with a hidden serial, policy, card number and end date. The
        ' stored 'card-001' is expected as 'Card-001'.
        Assert.Contains("<tr title='' ><td>Zorvex Care</td><td id='inscompany'>Zorvex Life <input type='hidden' id='_hidInslNo' value='1'/> </td>" &
                        "<td style='width:5px;text-overflow: ellipsis;max-width: 100px;'>Zorvex Prime</td><td>Card-001</td><td>31/01/2027</td></tr>", html)
        ' No TPA, policy, card number or end date: the company alone.
        Assert.Contains("<tr title='' ><td> </td><td id='inscompany'>Zorvex Health <input type='hidden' id='_hidInslNo' value='2'/> </td>" &
                        "<td style='width:5px;text-overflow: ellipsis;max-width: 100px;'></td><td></td><td></td></tr>", html)
        ' Zorvex Mutual is insured for the second patient only.
        Assert.DoesNotContain("Mutual", html)
        ' The insurance in hand (Ins_Slno) is left out.
        html = GetPage("ReqType=Ins_PatInsurances&sWord=&Pt_no=0000077701&Ins_Slno=1")
        Assert.DoesNotContain("Zorvex Life", html)
        Assert.Contains("Zorvex Health", html)
        ' The message div is the entire reply when the patient has no insurance.
        Assert.Equal("<div style='margin-top:35px' class=''>Insurance Details Not Found.</div>", GetPage("ReqType=Ins_PatInsurances&sWord=&Pt_no=0000077703&Ins_Slno="))
        ' No patient: no insurances, not those of every patient.
        Assert.Equal("<div style='margin-top:35px' class=''>Insurance Details Not Found.</div>", GetPage("ReqType=Ins_PatInsurances&sWord=&Pt_no=&Ins_Slno="))
        Assert.Equal("<div style='margin-top:35px' class=''>Insurance Details Not Found.</div>", GetPage("ReqType=Ins_PatInsurances&sWord=&Ins_Slno="))
        ' Names are written as text.
        Execute("UPDATE INSURANCE_COMPANY SET INC_DESC = 'Zorvex Health & Life' WHERE IN_CODE = 'LKI2'")
        ' After the rename, the ampersand must appear as &amp; inside the company cell.
        Assert.Contains("<td id='inscompany'>Zorvex Health &amp; Life <input", GetPage("ReqType=Ins_PatInsurances&sWord=&Pt_no=0000077701&Ins_Slno="))
    End Sub

    <Fact>
    Public Sub GetPatientListsThePatientsByNumber()
        ' The word is matched inside the patient number, so the highlight sits between '00000' and
        ' '1'. A NULL birth date gives ''.
        Dim html As String = GetPage("ReqType=HOS_INS-GetPatient&Word=7770")
        Assert.Contains("FillPatient('quinn abbot','0000077701','M','05/03/1980');"">00000" & Red & "7770</span>1<i style=""padding-left:10px;""> quinn abbot</i></a></li>", html)
        Assert.Contains("FillPatient('rhea moss','0000077702','F','');", html)
        Assert.Contains("No Items Found", GetPage("ReqType=HOS_INS-GetPatient&Word=99999999"))
    End Sub

    <Fact>
    Public Sub GetRelationListsTheRelations()
        Dim html As String = GetPage("ReqType=HOS_INS-GetRelation&Word=son")
        ' 'son' matches both Son and Grandson, and in Grandson only the matched tail is
        ' highlighted.
        Assert.Contains("FillRelation('Grandson','LKR2'  );"">Grand" & Red & "son</span></a>", html)
        Assert.Contains("FillRelation('Son','LKR1'  );", html)
        Assert.DoesNotContain("Mother", html)
        Assert.Contains("<li><a><span style='color:red'>No Items Found </span></a>", GetPage("ReqType=HOS_INS-GetRelation&Word=nomatchqq"))
        Execute("INSERT INTO RELATION VALUES ('LKR4', 'Son (adopted)')")
        ' The parenthesis in the word is matched literally, and the highlight ends before the
        ' closing ')'.
        Assert.Contains("FillRelation('Son (adopted)','LKR4'  );"">Son " & Red & "(adopted</span>)</a>", GetPage("ReqType=HOS_INS-GetRelation&Word=(adopted"))
    End Sub

    ' ---- Discounts ----

    <Fact>
    Public Sub GetDiscAuthorityListsTheAuthorities()
        Dim html As String = GetPage("ReqType=INS-GetDiscAuthority&Word=director")
        Assert.Contains("InsertAuthority('Finance Director','LKA2'  );"">Finance " & Red & "director</span></a>", html)
        Assert.Contains("InsertAuthority('Medical Director','LKA1'  );", html)
        Assert.DoesNotContain("Cashier", html)
        ' The discount look-ups answer a miss with their own message text.
        Assert.Contains("No list Found", GetPage("ReqType=INS-GetDiscAuthority&Word=nomatchqq"))
    End Sub

    <Fact>
    Public Sub GetDiscCategoryListsTheCategories()
        Dim html As String = GetPage("ReqType=INS-GetDiscCategory&Word=staff")
        Assert.Contains("InsertCategory('Staff Family','LKG1'  );"">" & Red & "staff</span> Family</a>", html)
        Assert.Contains("InsertCategory('Staff Self','LKG2'  );", html)
        Assert.DoesNotContain("VIP", html)
        Assert.Contains("No list Found", GetPage("ReqType=INS-GetDiscCategory&Word=nomatchqq"))
    End Sub

    ' ---- Settings ----

    <Fact>
    Public Sub GetSchemeListsTheSchemes()
        ' LKS3 'Plain Scheme' lacks the word, so only the two Zorvex schemes are listed.
        Dim html As String = GetPage("ReqType=INS_GetScheme&sWord=zorvex&TopUp=N")
        Assert.Contains("<li><a href=""javascript:InsertScheme('LKS1','Zorvex Gold');"">" & Red & "zorvex</span> Gold</a></li>", html)
        Assert.Contains("javascript:InsertScheme('LKS2','Zorvex Silver');", html)
        Assert.DoesNotContain("Plain", html)
        Assert.Equal("", GetPage("ReqType=INS_GetScheme&sWord=nomatchqq&TopUp=N"))
    End Sub

    <Fact>
    Public Sub GetinOrganisationListsTheOrganisations()
        Dim html As String = GetPage("ReqType=INS_GetinOrganisation&sWord=zorvex&TopUp=N")
        Assert.Contains("<li><a href=""javascript:InsertinOrganisation('LKO2','Zorvex Guild');"">" & Red & "zorvex</span> Guild</a></li>", html)
        Assert.Contains("javascript:InsertinOrganisation('LKO1','Zorvex Union');", html)
        Assert.DoesNotContain("Other Body", html)
        Assert.Equal("", GetPage("ReqType=INS_GetinOrganisation&sWord=nomatchqq&TopUp=N"))
    End Sub

    ' ---- Search words ----

    <Fact>
    Public Sub AQuoteInTheWordMatchesInEveryForm()
        ' The doubled quote is the SQL literal form of one apostrophe, giving names such as
        ' O'Zorvex Assist.
        Execute("INSERT INTO TPA (TP_CODE, TPC_NAME) VALUES ('LKT3', 'O''Zorvex Assist'), ('LKT4', 'O''Zorvex Direct')")
        Execute("INSERT INTO INSURANCE_COMPANY (IN_CODE, INC_DESC, TP_CODE) VALUES ('LKI6', 'O''Zorvex Mutual', 'LKT3'), ('LKI7', 'O''Zorvex Trust', 'LKT3')")
        ' Upper-cased with the quote doubled by the page (GetTPA, GetInsuranceList).
        Dim html As String = GetPage("ReqType=INS-GetTPA&Word=o'zorvex")
        Assert.Contains("InsertTPA('O\u0027Zorvex Assist','LKT3')", html)
        Assert.Contains("InsertTPA('O\u0027Zorvex Direct','LKT4')", html)
        Assert.Contains("InsertInsurance('O\u0027Zorvex Mutual','LKI6')", GetPage("ReqType=INS-GetInsurance&TpaCode=LKT3&Word=o'zorvex"))
        ' Upper-cased only (GetInsuranceName) and raw (GetTPAName).
        Assert.Contains("InsertInsuranceName('O\u0027Zorvex Trust','LKI7')", GetPage("ReqType=INS-GetInsList&Word=o'zorvex"))
        html = GetPage("ReqType=INS_GetTPAName&sWord=o'zorvex&TopUp=N")
        Assert.Contains("javascript:InsertTPAName('LKT4','O\u0027Zorvex Direct','','');"">" & Red & "o&#39;zorvex</span> Direct</a>", html)
    End Sub

End Class
