-- Schema of the insurance module, for MariaDB started with --sql-mode=ORACLE (stand-in for the
-- Oracle server). run.sh loads it into an empty database.

-- Hospital settings: one row.
CREATE TABLE HOSPITAL (
  HO_CODE VARCHAR2(10) PRIMARY KEY,
  HOC_NAME VARCHAR2(100),
  HOC_WEB_IMAGEPATH VARCHAR2(200),
  INC_PERIODRANGE NUMBER(5),
  HOC_DECIMALFORMAT VARCHAR2(20)
);
INSERT INTO HOSPITAL VALUES ('01', 'Hospital', 'http://127.0.0.1:8080/Images', 30, '0.00');

CREATE TABLE MENU (
  CUNIQ_ID VARCHAR2(50) PRIMARY KEY,
  NSUBMENU_ID NUMBER(10),
  CMODULE VARCHAR2(20),
  NMAIN_MENU NUMBER(10),
  CMENU_URL VARCHAR2(200)
);
INSERT INTO MENU VALUES ('PATIENT_SEARCH', 12, 'INS', 3, '../Patient/PatientSearch.aspx?Mode=S');

CREATE TABLE PATIENT (
  PT_NO VARCHAR2(10) PRIMARY KEY,
  PTC_TITLE VARCHAR2(10),
  PTC_PTNAME VARCHAR2(100) NOT NULL,
  PTC_SEX CHAR(1) NOT NULL,
  PTD_DOB DATE,
  PTC_MOBILE VARCHAR2(20),
  PTC_PHOTO VARCHAR2(100)
);

-- Masters that the look-ups and the request lists share.
CREATE TABLE TPA (
  TP_CODE VARCHAR2(10) PRIMARY KEY,
  TPC_NAME VARCHAR2(100) NOT NULL
);

CREATE TABLE INSURANCE_COMPANY (
  IN_CODE VARCHAR2(10) PRIMARY KEY,
  INC_DESC VARCHAR2(100) NOT NULL,
  TP_CODE VARCHAR2(10)
);

CREATE TABLE POLICY (
  PO_CODE VARCHAR2(10) PRIMARY KEY,
  POC_NAME VARCHAR2(100) NOT NULL,
  IN_CODE VARCHAR2(10)
);

CREATE TABLE DOCTOR (
  DO_CODE VARCHAR2(10) PRIMARY KEY,
  DOC_NAME VARCHAR2(100) NOT NULL,
  HO_CODE VARCHAR2(10)
);

-- Look-ups (issue: look-up lists)

-- Files attached to requests: IDC_DOCTYPE is 'Procedure' or 'Preapproval', IDC_REFSLNO the request.
CREATE TABLE INS_DOCUMENT (
  IDN_SLNO NUMBER(10) PRIMARY KEY,
  IDC_REFSLNO VARCHAR2(20) NOT NULL,
  IDC_DOCTYPE VARCHAR2(20) NOT NULL,
  IDC_FILEPATH VARCHAR2(200),
  IDD_DATE DATE NOT NULL
);

-- Procedure requests (issue: pre-approval requests and dashboards)

-- Surgery, pre-requests and pre-approvals (issue: pre-approval requests and dashboards)

-- E-claim and reimbursement (issue: e-claim files and bills)
