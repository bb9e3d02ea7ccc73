-- CAS tables, named and columned as the pages and the BLL queries read them.

CREATE TABLE DEPARTMENT (
    DP_CODE   varchar(20) PRIMARY KEY,
    DPC_DESC  varchar(200) NOT NULL,
    DPC_DPTYPE varchar(10)              -- P: physiotherapy
);

CREATE TABLE DOCTOR (
    DO_CODE   varchar(20) PRIMARY KEY,
    DOC_NAME  varchar(200) NOT NULL,
    DP_CODE   varchar(20) REFERENCES DEPARTMENT,
    MH_CODE   varchar(20),              -- hospital
    DOC_NONCON varchar(50),             -- non-consulting weekdays, e.g. 'SAT,SUN'
    DOC_MOBILE varchar(20),
    DOC_EMAIL  varchar(100),
    DOC_QUAL   varchar(100),
    DOC_REGNO  varchar(50),
    DOC_HOD    varchar(1) NOT NULL DEFAULT 'N',  -- head of the department
    DOC_SHOWSTANDBYAPP varchar(1),        -- Y: the scheduler shows standby appointments
    DOC_MODULES varchar(50),            -- modules the doctor works in, e.g. 'CD,OP'
    DOC_CASUALTY varchar(1) NOT NULL DEFAULT 'N' -- casualty (emergency) doctor
);

CREATE VIEW VW_DOCTOR AS SELECT DO_CODE, DOC_NAME, DP_CODE, MH_CODE, DOC_NONCON FROM DOCTOR;

CREATE TABLE DOCLEAVE (
    DO_CODE   varchar(20) NOT NULL,
    DO_DATE   date NOT NULL,
    CS_CODE   varchar(20),              -- session on leave; none: every session
    DOC_REMARKS varchar(500),
    PRIMARY KEY (DO_CODE, DO_DATE)
);

CREATE TABLE REFDOCTOR (                -- external (referring) doctors
    RD_CODE   varchar(20) PRIMARY KEY,
    RDC_NAME  varchar(200) NOT NULL
);

CREATE TABLE DOCTORCALLSTATUS (
    DCS_CODE   varchar(20) PRIMARY KEY,
    CALLSTATUS varchar(100) NOT NULL
);

CREATE TABLE HOSPITAL (
    MH_CODE   varchar(20) PRIMARY KEY,
    MHC_DESC  varchar(200) NOT NULL
);

-- Patients and admissions
CREATE TABLE SALUTATION (
    SA_CODE   varchar(20) PRIMARY KEY,
    SAC_ALIAS varchar(20)
);

CREATE TABLE PATIENT (
    PT_NO      varchar(20) PRIMARY KEY,
    SA_CODE    varchar(20),
    PTC_PTNAME varchar(200) NOT NULL,
    PTC_SEX    varchar(1),              -- M or F
    PTD_DOB    timestamp,
    PTC_PHOTO  varchar(200),            -- file under the web image path
    NT_CODE    varchar(20),
    PTC_PTTYPE varchar(2),              -- VI VIP, VV VVIP
    PTC_SCANNED varchar(1) NOT NULL DEFAULT 'N',  -- has scanned files
    PTC_MOBILE varchar(20),
    PTC_LOPHONE varchar(20)
);

CREATE TABLE NATIONALITY (
    NT_CODE   varchar(20) PRIMARY KEY,
    NTC_DESC  varchar(100) NOT NULL
);

CREATE TABLE INFDISEASE (
    DS_CODE   varchar(20) PRIMARY KEY,
    DSC_DESC  varchar(200) NOT NULL,
    DSC_TYPE  varchar(2) NOT NULL       -- CN contagious, VL vulnerable
);

CREATE TABLE PATINFDISEASE (
    PT_NO           varchar(20) NOT NULL,
    DS_CODE         varchar(20) NOT NULL,
    PTD_STARTDATE   timestamp NOT NULL,
    PTD_RELEASEDATE timestamp,
    PTC_REMARKS     varchar(500)
);

CREATE TABLE EXTADMISSION (             -- admissions of empanelled (external) doctors' patients
    EAC_SLNO      varchar(20) PRIMARY KEY,
    PT_NO         varchar(20) NOT NULL,
    VSC_SLNO      varchar(20),
    DO_CODE       varchar(20),          -- admitting doctor
    EAC_REFDOCODE varchar(20),          -- external doctor
    EAC_BED       varchar(20),
    EAC_STATUS    varchar(2),
    EAD_ENTDATE   timestamp NOT NULL,
    EAD_ADMDATE   timestamp,
    EAD_DISC      timestamp,            -- discharged on
    ED_SLNO       integer NOT NULL DEFAULT 0    -- entry made on the admission (0: none yet)
);

CREATE TABLE USERS (
    US_CODE   varchar(20) PRIMARY KEY,
    USC_NAME  varchar(100) NOT NULL,
    USC_LOGIN varchar(50),              -- login name
    DO_CODE   varchar(20)               -- the user's default doctor
);

CREATE TABLE APPBOOKING (
    APBK_SLNO            integer PRIMARY KEY,
    APBK_PTNO            varchar(20),
    APBK_PTNAME          varchar(200),
    APBK_APPDATE         timestamp,
    APBK_NOTES           varchar(2000),
    APBK_APPCANCEL       varchar(1) NOT NULL DEFAULT 'N',
    APBK_CREATEDBY       varchar(20),
    APBK_APPCREATEDON    timestamp,
    APBK_EDITEDBY        varchar(20),
    APBK_CANCELLEDBY     varchar(20),
    APBK_CANCELLEDDATE   timestamp,
    APBK_APPCANCELREMARK varchar(500),
    APBK_DOCTORCODE      varchar(20),
    MH_CODE              varchar(20),
    APBK_APPFROM         timestamp,
    APBK_APPTO           timestamp,
    APBK_APPSTANDBY      varchar(1) NOT NULL DEFAULT 'N',
    APBK_APPARRIVALMARK  varchar(1) NOT NULL DEFAULT 'N',
    APBK_APPCONFIRM      varchar(1) NOT NULL DEFAULT 'N',
    APBK_APPREMARKS      varchar(500),
    APBK_PTADDRESS       varchar(500),
    APBK_LOCALHOSPITALCODE varchar(20),
    APBK_APPFROMMODULE   varchar(2),        -- WP, PP (patient portal), MM
    APBK_APPTOKEN        integer,
    APBK_SESSIONCODE     varchar(20),
    APPTYPE              varchar(1) NOT NULL DEFAULT 'A',
    ADC_TELECONSULT      varchar(1) NOT NULL DEFAULT 'N',
    ADC_CONSULTFEE       varchar(1) NOT NULL DEFAULT 'N',
    VSC_FOLLOWUP         varchar(1) NOT NULL DEFAULT 'N',
    OPDC_CODE            varchar(20),
    NS_CODE              varchar(20),
    APBK_PTMOBILE        varchar(20)
);

CREATE TABLE OPREFERENCE (              -- a visit referred by another doctor
    PT_NO     varchar(20) NOT NULL,
    VSC_SLNO  varchar(20) NOT NULL,
    DO_CODE   varchar(20) NOT NULL,     -- referring doctor
    MH_CODE   varchar(20),
    RFD_DATE  timestamp NOT NULL
);

CREATE TABLE INPATIENT (
    IP_NO     varchar(20) PRIMARY KEY,
    PT_NO     varchar(20) NOT NULL,
    IPD_DATE  timestamp NOT NULL,       -- admitted on
    MH_CODE   varchar(20),
    NS_CODE   varchar(20),
    DO_CODE   varchar(20),              -- admitting (current) doctor
    BDC_NO    varchar(20),              -- bed
    IPC_STATUS  varchar(1),             -- set once discharged
    IPD_DISDATE timestamp,              -- discharged on
    IPC_DICREQSTATUS varchar(1) NOT NULL DEFAULT 'N',   -- discharge requested
    IPC_DISSUMSTATUS varchar(1) NOT NULL DEFAULT 'N',   -- discharge summary P(repared), A(pproved)
    IPC_OPRSTATUS    varchar(10),       -- PREOP, POSTOP
    IPC_DIAGNOSIS    varchar(500),
    IPC_OTHDIAGNOSIS varchar(500),
    INS_SLNO  varchar(20),              -- insurance
    SC_CODE   varchar(20)               -- scheme
);

CREATE TABLE IPCONSULT (                -- doctor visits of an admission
    OPN_KEY   integer PRIMARY KEY,
    IP_NO     varchar(20) NOT NULL,
    DO_CODE   varchar(20),
    VSD_DATE  timestamp
);

-- Diet
CREATE TABLE DIETTYPE (
    DT_CODE   varchar(20) PRIMARY KEY,
    DTC_DESC  varchar(200) NOT NULL,
    DTC_ALIAS varchar(100)
);

CREATE TABLE DIETGROUP (
    DG_CODE   varchar(20) PRIMARY KEY,
    DGC_DESC  varchar(200) NOT NULL
);

CREATE TABLE DIETSUPPLYTIME (
    CS_CODE   varchar(20) PRIMARY KEY,
    CSC_DESC  varchar(200) NOT NULL,
    CSN_ORDER integer NOT NULL DEFAULT 0
);

CREATE TABLE FOODITEM (                 -- extra food
    FI_CODE   varchar(20) PRIMARY KEY,
    FIC_DESC  varchar(200) NOT NULL
);

CREATE TABLE DIETBOOKING (
    DBN_SLNO     integer PRIMARY KEY,
    PT_NO        varchar(20) NOT NULL,
    IP_NO        varchar(20) NOT NULL,  -- IP number, or visit number for OP
    DBC_OPIP     varchar(1) NOT NULL DEFAULT 'I',
    DBD_FROMDATE timestamp NOT NULL,
    DBC_TYPE     varchar(20),
    DBC_CANCEL   varchar(1) NOT NULL DEFAULT 'N'   -- N or C(ancelled)
);

CREATE TABLE DIETBOOKINGDTL (           -- a day's diet of a booking, by group and supply time
    DBN_SLNO     integer NOT NULL,
    DBD_DATE     timestamp NOT NULL,
    DG_CODE      varchar(20),
    CS_CODE      varchar(20),
    DT_CODE      varchar(20),
    FI_CODE      varchar(20),
    DBC_STOP     varchar(1) NOT NULL DEFAULT 'N',
    DBC_CANCEL   varchar(1) NOT NULL DEFAULT 'N',
    DBC_APPROVED varchar(1) NOT NULL DEFAULT 'N'
);

CREATE TABLE STOPDIET (                 -- NPO (Y), no food (F) and restart events
    PT_NO       varchar(20) NOT NULL,
    IP_NO       varchar(20) NOT NULL,
    SDC_OPIP    varchar(1) NOT NULL DEFAULT 'I',
    SDD_DATE    timestamp NOT NULL,
    SDC_NPO     varchar(1) NOT NULL DEFAULT 'N',
    SDC_RESTART varchar(1) NOT NULL DEFAULT 'N'
);

CREATE TABLE DIETGROUPCOMB (
    DG_CODE   varchar(20) NOT NULL,     -- diet group
    CS_CODE   varchar(20) NOT NULL,     -- supply time
    DT_CODE   varchar(20) NOT NULL REFERENCES DIETTYPE,
    PRIMARY KEY (DG_CODE, CS_CODE, DT_CODE)
);

-- Nursing stations
CREATE TABLE NURSESTATION (
    NS_CODE   varchar(20) PRIMARY KEY,
    NSC_DESC  varchar(200) NOT NULL,
    OU_CODE   varchar(20) NOT NULL,     -- outlet
    NSC_ALIAS varchar(20)
);

CREATE TABLE ROOM (
    RM_CODE   varchar(20) PRIMARY KEY,
    NS_CODE   varchar(20) NOT NULL REFERENCES NURSESTATION,
    RT_CODE   varchar(20) NOT NULL      -- room type
);

-- Procedures
CREATE TABLE PROCEDUREMASTER (
    PD_CODE     varchar(20) PRIMARY KEY,
    PDC_DESC    varchar(200) NOT NULL,
    PD_TYPE     varchar(20),
    PD_OPIP     varchar(1) NOT NULL DEFAULT 'B',   -- O, I or B(oth)
    PD_INACTIVE varchar(1) NOT NULL DEFAULT 'N',
    DP_CODE     varchar(20),
    PDC_NURSEPROC varchar(1) NOT NULL DEFAULT 'N',
    PDC_ALIASNAME varchar(60),
    PDC_REPTYPE varchar(1) NOT NULL DEFAULT 'N',   -- how its result is reported: N/I/X a value, F free form, R scanned, M/C/L/P culture, ...
    PG_CODE     varchar(20),                       -- procedure group
    PDN_ORDER   integer NOT NULL DEFAULT 0
);

CREATE TABLE PROCFAVOURITE (
    DO_CODE   varchar(20) NOT NULL,
    PD_CODE   varchar(20) NOT NULL REFERENCES PROCEDUREMASTER,
    PRIMARY KEY (DO_CODE, PD_CODE)
);

-- Physiotherapy
CREATE TABLE PHYSIOTHERAPY (
    PHY_CODE      varchar(20) PRIMARY KEY,
    PT_NO         varchar(20) NOT NULL,
    OPIP          varchar(1) NOT NULL,
    PHY_STARTDATE timestamp NOT NULL,
    PHY_ENDDATE   timestamp NOT NULL,
    DO_CODE       varchar(20),          -- requested by
    VSC_SLNO      varchar(20),          -- visit or IP number
    TREATMENT     varchar(4000)
);

CREATE TABLE DIAGNOSIS (
    DIAG_CODE varchar(20) PRIMARY KEY,
    DIAG_DESC varchar(500)
);

CREATE TABLE PHYSIODIAGNOSIS (
    PHY_CODE    varchar(20) NOT NULL,
    DIAG_CODE   varchar(20) NOT NULL,
    PDC_REMARKS varchar(500),
    PRIMARY KEY (PHY_CODE, DIAG_CODE)
);

CREATE TABLE PHYSIOSESSION (
    PSN_SLNO  integer PRIMARY KEY,
    PSC_DESC  varchar(200) NOT NULL
);

CREATE TABLE PHYSIOPROCEDURE (
    PHY_CODE    varchar(20) NOT NULL REFERENCES PHYSIOTHERAPY,
    PSN_NO      integer NOT NULL,       -- session
    PD_CODE     varchar(20) NOT NULL REFERENCES PROCEDUREMASTER,
    PHY_REMARKS varchar(500),
    PRIMARY KEY (PHY_CODE, PSN_NO, PD_CODE)
);

CREATE TABLE PHYSIOEQUIPMENT (
    EQ_CODE   varchar(20) PRIMARY KEY,
    EQ_NAME   varchar(200)
);

-- Delivery
CREATE TABLE ANESTHESIATYPE (
    AN_CODE   varchar(20) PRIMARY KEY,
    ANC_DESC  varchar(200) NOT NULL
);

CREATE TABLE DELIVERYTYPE (
    DT_CODE   varchar(20) PRIMARY KEY,
    DTC_DESC  varchar(200) NOT NULL
);

CREATE TABLE UNITS (
    UT_CODE   varchar(20) PRIMARY KEY,
    UTC_DESC  varchar(200) NOT NULL
);

-- Immunization, medication and blood bank
CREATE TABLE IMMNREMARKS (
    IMM_SLNO    varchar(20) NOT NULL,
    IMM_REMARKS varchar(500) NOT NULL
);

CREATE TABLE ITEMMASTER (
    IT_CODE   varchar(20) PRIMARY KEY,
    ITC_DESC  varchar(200) NOT NULL,
    ITC_GENERICNAME varchar(200)
);

CREATE TABLE PATIENTMEDICATION (
    PT_NO     varchar(20) NOT NULL,
    IT_CODE   varchar(20) NOT NULL,
    PMD_DATE  timestamp
);

CREATE TABLE BLOODCOMPONENT (
    BC_CODE           varchar(20) PRIMARY KEY,
    BCC_COMPONENTNAME varchar(200) NOT NULL
);

CREATE TABLE BCSTOCKHEADER (            -- a processed blood collection
    BCSH_SLNO        integer PRIMARY KEY,
    BC_CODE          varchar(20),
    BCSH_PROCESSDATE timestamp,
    BCSH_EXPIRYDATE  timestamp,
    BLDGRP           varchar(10),
    MH_CODE          varchar(20)
);

CREATE TABLE BCSTOCKDETAIL (            -- its bags, and the patient a bag was issued to
    BCSH_SLNO       integer NOT NULL,
    BCSD_FINALBAGNO varchar(30) NOT NULL,
    BCSD_ISSUEPTNO  varchar(20),
    BCSD_ISSUEIPNO  varchar(20),         -- and the admission
    PRIMARY KEY (BCSH_SLNO, BCSD_FINALBAGNO)
);

-- Settings
CREATE TABLE HOSPITALSETTINGS (
    HSC_WEBIMAGEPATH varchar(200),
    HSN_DISCHARGEHOURS      integer NOT NULL DEFAULT 0,        -- hours a discharged in-patient stays listed
    HSC_HIDEDRHOMEPAGEDATA  varchar(1) NOT NULL DEFAULT 'N',
    HSC_SHOWADMITDATEINLIST varchar(1) NOT NULL DEFAULT 'N',
    HSC_SHOWNSIPLIST        varchar(1) NOT NULL DEFAULT 'N',
    HSC_TIMEFORMAT     varchar(10),
    HSC_TIMEFORMATTYPE varchar(10),
    HSC_STANDBYCAS     varchar(1),        -- Y: standby appointments show in the scheduler
    HSC_DEFAULTUNITOFTEMP varchar(1),   -- F or C
    HSC_APPOINTMENTMODE integer NOT NULL DEFAULT 0,  -- 0 slot time, 1 token
    HSC_DOCWISEPATREMARKS     varchar(1) NOT NULL DEFAULT 'N',   -- remarks kept per doctor
    HSC_SHOWPATIENTTYPEINLIST varchar(1) NOT NULL DEFAULT 'N'
);

CREATE TABLE DOCTORSETTINGS (
    DO_CODE                 varchar(20) PRIMARY KEY,
    DSC_ENABLETEXTSELECTION varchar(1) NOT NULL DEFAULT 'N',
    DSC_CONSULTTYPE         varchar(1) NOT NULL DEFAULT 'N',  -- Y: New/Old by VSC_FIRST (consult schedule)
    DSC_DISPTOKEN           varchar(1) NOT NULL DEFAULT 'N',  -- token display button
    DSC_EXTERNALREFERRENCE  varchar(1) NOT NULL DEFAULT 'N',
    DSC_ORDERBYTOKEN        varchar(1) NOT NULL DEFAULT 'N',
    DSC_SHOWAPPTIMEINPATLIST varchar(1) NOT NULL DEFAULT 'N', -- Y all, A booked patients only
    DSC_TOKENDISPTV         varchar(1) NOT NULL DEFAULT 'N',
    DSC_WITHPTNAME          varchar(1) NOT NULL DEFAULT 'N',  -- token display shows the name
    DSC_WITHPTNO            varchar(1) NOT NULL DEFAULT 'N',
    DSC_BEINGSEENOPT        varchar(1) NOT NULL DEFAULT 'N'
);

-- Investigations: a bill of procedures and their test results
CREATE TABLE BILLMAST (
    BMC_SLNO   varchar(20) PRIMARY KEY,
    PT_NO      varchar(20) NOT NULL,
    DO_CODE    varchar(20),
    VSC_SLNO   varchar(20),
    IP_NO      varchar(20),
    NS_CODE    varchar(20),
    BMC_OPIP   varchar(1) NOT NULL,      -- O or I
    BMC_STATUS varchar(20) NOT NULL DEFAULT 'Billed',
    PRD_DATE   timestamp,                -- prescribed on
    BMD_DATE   timestamp NOT NULL,       -- billed on
    BMD_COLL   timestamp,                -- sample collected on
    BMC_DOCVIEWREMARKS  varchar(500),    -- doctor's remarks on viewing the results
    BMC_PTINFORMREMARKS varchar(500)     -- remarks on informing the patient
);

CREATE TABLE TESTRESULT (
    BMC_SLNO      varchar(20) NOT NULL,
    PD_CODE       varchar(20) NOT NULL,  -- the procedure billed
    TSC_PDCODESUB varchar(20),           -- its test, for a group
    TSC_RESULT    varchar(500),
    TSC_FLAG      varchar(1) NOT NULL DEFAULT 'N',   -- N normal, A abnormal, P panic
    TSD_CHECKDATE timestamp,             -- completed on
    TSC_DOCVIEWED varchar(1) NOT NULL DEFAULT 'N',
    BMC_CNT       integer NOT NULL DEFAULT 1,        -- line of the bill
    TSN_RESULT    numeric,               -- a numeric result, with its normal range
    TSN_FROM_NORM numeric,
    TSN_TO_NORM   numeric,
    TSC_NORMAL    varchar(200),          -- normal value of a text result
    TSC_UNITS     varchar(50),
    TSC_RESULTSYMBOL varchar(10),
    TSC_REMARKS   varchar(500),
    TSC_ADVICE    varchar(500),
    TSC_CHECKED   varchar(1) NOT NULL DEFAULT 'Y',   -- P provisional
    TSC_RESULTHIDE varchar(1) NOT NULL DEFAULT 'N',  -- Y shown to the ordering doctor only
    TSC_RESULTTEXT text,                 -- free-form or scanned result (RTF or text)
    TSC_RESULTINFILE varchar(1) NOT NULL DEFAULT 'N', -- Y the scanned result is a file
    TSC_RESULTFILEPATH varchar(500),
    TSC_RESULTFILENAME varchar(200)
);

-- EMR look-ups
CREATE TABLE IMPLANT (
    IMPLANT_CODE varchar(20) PRIMARY KEY,
    IMPLANT_DESC varchar(200) NOT NULL
);

CREATE TABLE OTNOTES (
    OTNOTE_CODE varchar(20) PRIMARY KEY,
    PT_NO       varchar(20) NOT NULL,
    DO_CODE     varchar(20),
    OPIP        varchar(1),
    OTD_DATE    timestamp NOT NULL
);

CREATE TABLE MEDCATEGORY (
    MEDCATCODE varchar(20) PRIMARY KEY,
    MEDCATDESC varchar(200) NOT NULL
);

CREATE TABLE DOSAGESCHEDULE (
    FS_CODE   varchar(20) PRIMARY KEY,
    FM_CODE   varchar(20) NOT NULL,     -- dosage form
    FSC_DESC  varchar(200) NOT NULL
);

CREATE TABLE ICDFAVOURITE (
    DO_CODE     varchar(20) NOT NULL,
    ICD_CODE    varchar(20) NOT NULL,
    ICD_VERSION varchar(10) NOT NULL,
    PRIMARY KEY (DO_CODE, ICD_CODE, ICD_VERSION)
);

CREATE TABLE MEDDICTIONARY (
    MDC_WORD  varchar(100) PRIMARY KEY
);

CREATE TABLE EMRTEMPLATE (
    TMC_TYPE    varchar(20) NOT NULL,
    TMC_KEYWORD varchar(50) NOT NULL,
    TMC_DESC    varchar(4000),
    DO_CODE     varchar(20)             -- the doctor's own template; none: common
);

-- Outlets, bill counters and nursing parameters
CREATE TABLE OUTLET (
    OU_CODE   varchar(20) PRIMARY KEY,
    OUC_DESC  varchar(100) NOT NULL,
    OUC_TYPE  varchar(5) NOT NULL,      -- U: laundry
    MH_CODE   varchar(20)
);

CREATE TABLE BILLCOUNTER (
    BC_CODE   varchar(20) PRIMARY KEY,
    BCC_DESC  varchar(100) NOT NULL,
    OU_CODE   varchar(20) NOT NULL
);

CREATE TABLE NURSEPARAM (
    OU_CODE                   varchar(20) PRIMARY KEY,
    NPC_VERBALORDEREYEWITNESS varchar(1) NOT NULL DEFAULT 'N'
);

CREATE TABLE CSSDREMARKS (
    CR_CODE   varchar(20) PRIMARY KEY,
    CRC_DESC  varchar(200) NOT NULL
);

CREATE TABLE DISCARDREASON (            -- blood bag discard
    RS_CODE   varchar(20) PRIMARY KEY,
    RSC_DESC  varchar(200) NOT NULL
);

-- Verbal orders of in-patients, with their medicines and investigations
CREATE TABLE VERBALORDER (
    VON_SLNO         integer PRIMARY KEY,
    IP_NO            varchar(20) NOT NULL,
    DO_CODE          varchar(20),       -- doctor informed
    VOC_NURSE        varchar(20),       -- user
    VOD_CALLDATE     timestamp NOT NULL,
    VOC_CALLTYPE     varchar(10),
    VOC_INSTRCTIONS  varchar(4000),
    VOC_DBLVERIFIED  varchar(1) NOT NULL DEFAULT 'N',
    VOC_DBLVERIFUSER varchar(20),
    VOC_APPROVED     varchar(1) NOT NULL DEFAULT 'N',
    VOC_APPRDOCODE   varchar(20),
    VOC_APPRREMARKS  varchar(4000)
);

CREATE TABLE IPPRESCRIPTION (
    IPP_SLNO       integer PRIMARY KEY,
    IP_NO          varchar(20) NOT NULL,
    VON_SLNO       integer,
    IT_CODE        varchar(20) NOT NULL,
    IPPC_DOSAGE    varchar(20),
    IPPC_FREQUENCY varchar(50),
    IPPC_ROUTE     varchar(50),
    IPPN_PERIOD    integer,
    IPPC_REMARKS   varchar(500),
    IPPN_STATUS    integer NOT NULL DEFAULT 2,   -- 1 stop, 2 continue, 3 stop after course
    IPPD_DATE      timestamp NOT NULL,
    IPPC_DISCHARGE varchar(1) NOT NULL DEFAULT 'N'
);

CREATE TABLE IPINVESTIGATION (
    IP_NO       varchar(20) NOT NULL,
    VON_SLNO    integer,
    PD_CODE     varchar(20) NOT NULL,
    IID_REQDATE timestamp NOT NULL,
    IIC_REMARKS varchar(500)
);

-- AjaxRequest.EmrInPatientList.vb, AjaxRequest.MrdInPatientList.vb, AjaxRequest.EmpanelledRequestList.vb: in-patient lists, empanelled admission requests
CREATE TABLE SCHEME (
    SC_CODE   varchar(20) PRIMARY KEY,
    SCC_DESC  varchar(200) NOT NULL
);

CREATE TABLE IPTRANSFER (               -- an admission handed on by doctor DO_CODE
    TR_SLNO   varchar(20) PRIMARY KEY,
    IP_NO     varchar(20) NOT NULL,
    DO_CODE   varchar(20) NOT NULL,
    TRD_DATE  timestamp NOT NULL
);

CREATE TABLE CROSSCONSULT (             -- an admission referred to doctor DO_CODE
    CV_SLNO   varchar(20) PRIMARY KEY,
    IP_NO     varchar(20) NOT NULL,
    DO_CODE   varchar(20) NOT NULL,
    CVC_CLOSE varchar(1) NOT NULL DEFAULT 'N'
);

CREATE TABLE EXTADMREQUEST (            -- an external (empanelled) doctor's request to admit a patient
    VSC_SLNO          varchar(20) PRIMARY KEY,
    PT_NO             varchar(20) NOT NULL,
    DO_CODE           varchar(20),      -- doctor asked to admit
    VSC_EXTREFDOCODE  varchar(20),      -- external doctor
    VSD_DATE          timestamp NOT NULL,
    VSD_EXTADMREQDATE timestamp,        -- admission asked for
    VSC_STATUS        varchar(2),
    VSC_FIRST         varchar(10) NOT NULL DEFAULT 'F',   -- R[IP]: revisit of an in-patient
    INS_SLNO          varchar(20),
    SC_CODE           varchar(20),
    EMERGENCY         varchar(1) NOT NULL DEFAULT 'N'
);

CREATE VIEW VW_EMRINPATIENT AS      -- an admission with its patient, as the in-patient lists show it
SELECT I.IP_NO, I.PT_NO, I.DO_CODE AS DOCODE, D.DOC_NAME, I.NS_CODE, COALESCE(N.NSC_DESC, '') AS NURSTATION, I.BDC_NO,
    I.IPD_DATE, I.IPC_STATUS, I.IPD_DISDATE, I.IPC_DICREQSTATUS, I.IPC_DISSUMSTATUS AS DISSUMSTATUS, I.IPC_OPRSTATUS AS OPRSTATUS,
    I.IPC_DIAGNOSIS AS DIAGNOSIS, I.IPC_OTHDIAGNOSIS AS OTHDIAGNOSIS, I.INS_SLNO, I.SC_CODE, C.SCC_DESC AS SCHEMENAME,
    P.PTC_PTNAME AS PTNAME, P.PTC_PHOTO AS PATIENTPHOTO, S.SAC_ALIAS, P.PTC_PTTYPE AS PTTYPE, P.PTC_SCANNED, COALESCE(P.PTC_SEX, '') AS PTC_SEX,
    date_part('year', age(P.PTD_DOB)) AS PTN_YEARAGE, date_part('month', age(P.PTD_DOB)) AS PTN_MONTHAGE, date_part('day', age(P.PTD_DOB)) AS PTN_DAYAGE,
    T.NTC_DESC AS PTC_NATIONALITY,
    (SELECT MIN(F.DSC_TYPE) FROM PATINFDISEASE X JOIN INFDISEASE F ON F.DS_CODE = X.DS_CODE
     WHERE X.PT_NO = I.PT_NO AND (X.PTD_RELEASEDATE IS NULL OR X.PTD_RELEASEDATE > now())) AS INFECTSTATUS
FROM INPATIENT I JOIN PATIENT P ON P.PT_NO = I.PT_NO LEFT JOIN SALUTATION S ON S.SA_CODE = P.SA_CODE
    LEFT JOIN NATIONALITY T ON T.NT_CODE = P.NT_CODE LEFT JOIN DOCTOR D ON D.DO_CODE = I.DO_CODE
    LEFT JOIN NURSESTATION N ON N.NS_CODE = I.NS_CODE LEFT JOIN SCHEME C ON C.SC_CODE = I.SC_CODE;
-- Antenatal summary (AjaxRequest.AntenatalSummary.vb): previous pregnancies, antenatal course and notes of a consultation
CREATE TABLE ANTPREVPREGNANCY (
    PT_NO          varchar(20) NOT NULL,
    OPN_KEY        integer NOT NULL,      -- consultation it was entered in
    PPD_ENTDATE    timestamp NOT NULL,
    PP_YEAR        integer,
    PP_GENDER      varchar(1),            -- M or F
    PP_GESTAGE     integer,
    PP_BIRTHWT     numeric,
    DT_CODE        varchar(20),           -- delivery type
    PP_BIRTHPLACE  varchar(200),
    PP_DURATION    varchar(50),
    PPC_CURRSTATUS varchar(200),
    PP_COMMENTS    varchar(2000)
);

CREATE TABLE ANTENATALCOURSE (
    PT_NO           varchar(20) NOT NULL,
    OPN_KEY         integer NOT NULL,
    AC_SLNO         integer NOT NULL,
    AC_DATE         date,
    AC_GESTAGEU     varchar(20),          -- by ultrasound
    AC_GESTAGE      varchar(20),          -- by dates
    AC_FUNDALHT     numeric,
    AC_BP           varchar(20),
    AC_URINESUG     varchar(50),
    AC_HB           numeric,
    AC_PRESENTN     varchar(50),
    AC_FH           varchar(50),
    ACC_LIQUORSTATE varchar(50),
    AC_ODEMAFT      varchar(50),
    AND_RETVISIT    date,
    AC_SIGN         varchar(100),
    AC_HRISK        varchar(50),
    AC_WEIGHT       numeric,
    AC_COMM         varchar(2000),
    ACC_CANCEL      varchar(1) NOT NULL DEFAULT 'N'
);

CREATE TABLE ANTENATALNOTES (           -- flags are Y or N; each xx_REM / xxREM is the flag's remark
    PT_NO        varchar(20) NOT NULL,
    OPN_KEY      integer NOT NULL,
    AND_DATE     timestamp NOT NULL,
    LMP date, EDD date, US date, EDD_REVISED date,
    ANN_MENARCH integer, ANN_MARITAL integer, LMP_CYCLE varchar(200),
    GRAVIDA integer, PARA integer, TOT_LIVE_BIRTH integer, TOT_ABORTION integer, TOT_ECTOPIC integer, TOT_STILLBIRTH integer,
    TOT_NEONATAL_DEATH integer, HEAVY_BIRTH_WEIGHT numeric, TOT_PREGNANCY integer, LOW_BIRTH_WEIGHT numeric,
    ANC_MEDICALHIST varchar(2000), ANC_AANEMIA varchar(500), ANC_UTI varchar(500), ANC_TORCHINFEC varchar(500), ANC_OTHERS varchar(2000),
    MICTURITION varchar(200), BOWELS varchar(200), FLOW varchar(200), DYMENO varchar(200), IMB varchar(1), PCB varchar(1), PMB varchar(1),
    AND_PHYEXAMDATE date,
    PE_HEAD varchar(1), PE_HEAD_REM varchar(500), PE_ENT varchar(1), PE_ENT_REM varchar(500), PE_TEETH varchar(1), PE_TEETH_REM varchar(500),
    PE_BREAST varchar(1), PE_BREAST_REM varchar(500), PE_RESP varchar(1), PE_RESP_REM varchar(500), PE_ABDOMEN varchar(1), PE_ABDOMEN_REM varchar(500),
    PE_CYTOLOGY varchar(1), PE_CYTOLOGY_REM varchar(500), PE_NEURO varchar(1), PE_NEURO_REM varchar(500), PE_HEART varchar(1), PE_HEART_REM varchar(500),
    PE_PELVIS varchar(1), PE_PELVIS_REM varchar(500), PE_VAGINA varchar(1), PE_VAGINA_REM varchar(500), PE_FORNICES varchar(1), PE_FORNICES_REM varchar(500),
    PE_UTERUS varchar(1), PE_UTERUS_REM varchar(500), PE_CERVIX varchar(1), PE_CERVIX_REM varchar(500), PE_ADNEXA varchar(1), PE_ADNEXA_REM varchar(500),
    US_DATE date, US_GESTAGE integer, US_AGEDURATION varchar(20), US_GESTAGEDAYS integer, US_AMNOFLUID varchar(100), US_PRESENTATION varchar(100),
    ANC_MATURITY varchar(100), US_PLASANTA varchar(100), US_BPD varchar(50), US_FL varchar(50), US_AC varchar(50), US_EFW varchar(50), US_CRL varchar(50),
    US_PL varchar(50), US_GS varchar(50), US_YS varchar(50), US_NT varchar(50), US_HC varchar(50), US_AFI varchar(50), US_FH varchar(50),
    ANC_DOPPLER varchar(200), ANC_RATIO varchar(200), ANC_ECTOPIC varchar(200), US_COMMENTS varchar(2000), US_GENDER varchar(200),
    DA_ASSESS varchar(1),                 -- S expect SVD, T trial of labour, E elective CS, else repeat CS
    AND_PELVICASESDATE date, DA_ANTENOTES varchar(2000), DA_GENETIC varchar(2000),
    DT_SMOKE varchar(1), DT_SMOKEREM varchar(500), DT_ALCOHOL varchar(1), DT_ALCOHOLREM varchar(500), DT_DRUG varchar(1), DT_DRUGREM varchar(500),
    DT_WORKPLAN varchar(1), DT_WORKPLANREM varchar(500), DT_EXERCISE varchar(1), DT_EXERCISEREM varchar(500), DT_COITUS varchar(1), DT_COITUSREM varchar(500),
    DT_REST varchar(1), DT_RESTREM varchar(500), DT_TRAVEL varchar(1), DT_TRAVELREM varchar(500), DT_PREMATURE varchar(1), DT_PREMATUREREM varchar(500),
    DT_PREGNANCY varchar(1), DT_PREGNANCYREM varchar(500), DT_PRENATAL varchar(1), DT_PRENATALREM varchar(500), DT_DENTAL varchar(1), DT_DENTALREM varchar(500),
    ANC_RSKJVD varchar(1), ANC_RSKJVDREM varchar(500), DT_BREASTFEED varchar(1), DT_BREASTFEEDREM varchar(500), DT_NUTRITION varchar(1), DT_NUTRITIONREM varchar(500),
    DT_DIET varchar(1), DT_DIETREM varchar(500), DT_BREASTCARE varchar(1), DT_BREASTCAREREM varchar(500), DT_FMCOUNTS varchar(1), DT_FMCOUNTSREM varchar(500),
    DT_PAINRELIEF varchar(1), DT_PAINRELIEFREM varchar(500), DT_DELIVERYTYPE varchar(1), DT_DELIVERYTYPEREM varchar(500), DT_LABOURSUPP varchar(1), DT_LABOURSUPPREM varchar(500),
    DT_EARLYDISCHARGE varchar(1), DT_EARLYDISCHARGEREM varchar(500), DT_CIRCUMREM varchar(500), DT_ROOM varchar(1), DT_ROOMREM varchar(500),
    ANC_DTOTHER varchar(1), ANC_DTOTHERSREM varchar(500)
);

-- Infertility and gynaecology summaries (AjaxRequest.InfertilitySummary.vb, AjaxRequest.GynecSummary.vb): one row a visit of a doctor
CREATE TABLE INFERTILITY (              -- flags are Y or N; each xxDATA column is its detail text
    PT_NO     varchar(20) NOT NULL,
    VSC_SLNO  varchar(20) NOT NULL,     -- visit
    OPN_KEY   integer NOT NULL,         -- consultation
    DO_CODE   varchar(20) NOT NULL,
    VSD_DATE  timestamp NOT NULL,
    IN_PAIN varchar(1),                 -- L, N, H, S(pasmodic), C(ongestive)
    IN_CLOT varchar(1),                 -- L, N, H, S
    INFERTILITY varchar(1),             -- P primary, else secondary
    IN_MYEAR integer, IN_MMONTH integer, IN_TYEAR integer, IN_TMONTH integer, IN_LMPDATE date,
    IN_PRESS varchar(1), IN_PRESSDATA varchar(500), IN_DM varchar(1), IN_DMDATA varchar(500), IN_DB varchar(1), IN_DBDATA varchar(500),
    IN_THYROID varchar(1), IN_THYROIDDATA varchar(500), IN_ILLNESS varchar(1), IN_ILLNESSDATA varchar(500),
    IN_LAP_DATE date, IN_LAP_UTRUS varchar(100), IN_LAP_UTRUSDATA varchar(500), IN_LAP_ROVARY varchar(100), IN_LAP_ROVARYDATA varchar(500),
    IN_LAP_LOVARY varchar(100), IN_LAP_LOVARYDATA varchar(500), IN_LAP_CYSTECTOMY varchar(200), IN_LAP_LOD varchar(1), IN_LAP_RTUBE varchar(200),
    IN_LAP_LTUBE varchar(200), IN_LAP_ADHESION varchar(200), IN_LAP_ENDOMETRIOSIS varchar(200), IFC_SURLSOTHER varchar(2000),
    IN_HYS_CAVITY varchar(100), IN_HYS_CAVITYDATA varchar(500), IN_GALACTORHEA varchar(200), IN_HIRSUITISM varchar(200),
    IN_BAS_SCAN varchar(100), IN_BAS_UTRUS varchar(100), IN_BAS_UTRYSDATA varchar(500), IN_BAS_ROVARY varchar(100), IN_BAS_ROVARYDATA varchar(500),
    IN_BAS_LOVARY varchar(100), IN_BAS_LOVARYDATA varchar(500), IFC_SURBSOTHER varchar(2000),
    IN_SEMREMARKS varchar(2000), IN_MORPHOLOGY varchar(100), IN_MORPHOLOGYDATA varchar(500),
    IFD_FSDATE date, IFN_FSDAY integer, IFN_FSENDOM numeric, IFC_FSUNIT varchar(20), IFC_FSROV varchar(500), IFC_FSLOV varchar(500),
    IFC_FSPOM varchar(2000), IFC_FSREMARKS varchar(2000)
);

CREATE TABLE INFOBSTETRIC (             -- obstetric history entered at an infertility visit
    PT_NO     varchar(20) NOT NULL,
    VSC_SLNO  varchar(20) NOT NULL,
    OPN_KEY   integer NOT NULL,
    DO_CODE   varchar(20) NOT NULL,
    OBST_SLNO integer NOT NULL,
    OBST_SPONTANIOUS varchar(50), OBST_TREATED varchar(50), OBST_UPT varchar(50), OBST_SCAN varchar(50), OBST_DC varchar(50),
    OBST_LBIRTH varchar(50), OBST_SEX varchar(10), OBST_AGE varchar(20)
);

CREATE TABLE INFSEMEN (                 -- semen analyses entered at an infertility visit
    PT_NO     varchar(20) NOT NULL,
    VSC_SLNO  varchar(20) NOT NULL,
    OPN_KEY   integer NOT NULL,
    DO_CODE   varchar(20) NOT NULL,
    ISN_SLNO  integer NOT NULL,
    ISD_DATE  date,
    ISC_VOLUME varchar(20), ISC_VISCOSITY varchar(50), ISC_TOTSPERMCNT varchar(50), ISN_ACTIVEMOT integer, ISN_SLUGGMOT integer, ISN_DEAD integer,
    ISC_PUS varchar(50), ISC_RBC varchar(50), ISN_NORMAL varchar(20), ISN_ABNORMAL varchar(20)
);

CREATE TABLE MARITALSTATUS (
    MS_CODE   varchar(20) PRIMARY KEY,
    MSC_DESC  varchar(100)
);

CREATE TABLE GYNECOLOGY (
    PT_NO     varchar(20) NOT NULL,
    VSC_SLNO  varchar(20) NOT NULL,
    OPN_KEY   integer NOT NULL,
    DO_CODE   varchar(20) NOT NULL,
    VSD_DATE  timestamp NOT NULL,
    OPC_COMPLAINT varchar(2000), OPC_OUTSIDEINV varchar(2000), CURRMEDI varchar(2000), GYC_FINDINGS varchar(2000), GYC_MEDICINES varchar(2000),
    G_VALUE varchar(10), A_VALUE varchar(10), P_VALUE varchar(10), ALIVE varchar(10), OBST_OTHERS varchar(2000),
    MS_CODE varchar(20), MENSUS varchar(500), LMP date, CONTACEPTION varchar(500), PGH_OTHERS varchar(2000), SPECIAL_COMMENTS varchar(2000),
    LOCALEXAM varchar(2000), PLAN_TREATMENT varchar(2000), OTHER_REPORTS varchar(2000), US_FINDINGS varchar(2000),
    DM varchar(200), HT varchar(200), MALIGNANCY varchar(200), FH_OTHERS varchar(2000),
    BLOOD_DISORDER varchar(200), BLOOD_GROUP varchar(10), RH varchar(10), SMOKING varchar(200), SH_OTHERS varchar(2000)
);

-- Appointment scheduler: AjaxRequest.AppDayView.vb (AppDayView), AjaxRequest.AppWeekView.vb (AppWeekView)
CREATE TABLE CONSULTSESSION (           -- consulting sessions; only the time of day counts
    CS_CODE   varchar(20) PRIMARY KEY,
    CSC_DESC  varchar(100) NOT NULL,
    CSN_STIME timestamp NOT NULL,
    CSN_ETIME timestamp NOT NULL,
    CSC_ALIAS varchar(20)
);

CREATE TABLE OPDCONSULTTYPE (
    OPDC_CODE  varchar(20) PRIMARY KEY,
    OPDC_SHORT varchar(10),
    OPDC_DESC  varchar(100)
);

CREATE TABLE DOCSCHEDULE (              -- a doctor's session on the days from and to
    SCH_CODE         varchar(20) PRIMARY KEY,
    DO_CODE          varchar(20) NOT NULL,
    MH_CODE          varchar(20) NOT NULL,
    CS_CODE          varchar(20) NOT NULL,
    SCD_FROMDATE     date NOT NULL,
    SCD_TODATE       date NOT NULL,
    SCN_SLOTDURATION integer NOT NULL,  -- minutes
    SCC_TITLE        varchar(100),
    SCT_BREAKSTART   time,
    SCT_BREAKEND     time,
    OPDC_CODE        varchar(20)
);

CREATE TABLE APPBLOCK (                 -- blocked appointment slots, by time or by token
    APBLK_NO        integer PRIMARY KEY,
    MH_CODE         varchar(20) NOT NULL,
    AB_DOCTORCODE   varchar(20) NOT NULL,
    AB_SESSIONCODE  varchar(20),
    AB_APPFROM      timestamp NOT NULL,
    AB_APPTO        timestamp NOT NULL,
    APN_FROMTOKEN   integer,
    APN_TOTOKEN     integer,
    AB_BLOCKREMARKS varchar(500)
);

CREATE TABLE HOSPHOLIDAY (
    MH_CODE   varchar(20) NOT NULL,
    HOD_DATE  timestamp NOT NULL,
    HOC_DESC  varchar(200)
);

CREATE TABLE USERRIGHTS (               -- a user's rights (Y or N) on a screen of an application
    US_CODE     varchar(20) NOT NULL,
    URC_APPCODE varchar(10) NOT NULL,
    URC_MENU    varchar(100) NOT NULL,
    MH_CODE     varchar(20) NOT NULL,
    URC_ADD     varchar(1) NOT NULL DEFAULT 'N',
    URC_EDIT    varchar(1) NOT NULL DEFAULT 'N',
    URC_DELETE  varchar(1) NOT NULL DEFAULT 'N'
);

CREATE TABLE USERSPECIALRIGHTS (        -- special rights, granted to a user code or a user name
    MH_CODE    varchar(20) NOT NULL,
    USR_USER   varchar(100) NOT NULL,
    USR_MODULE varchar(10) NOT NULL,
    USR_TYPE   varchar(10) NOT NULL,
    USR_RIGHT  varchar(50) NOT NULL
);

-- Token appointments: AjaxRequest.AppTokenDayView.vb (AppToken_DayView), AjaxRequest.AppTokenWeekView.vb (AppToken_WeekView)
CREATE TABLE DOCTOKENSETTINGS (         -- a doctor's token session
    DO_CODE         varchar(20) NOT NULL,
    MH_CODE         varchar(20) NOT NULL,
    CS_CODE         varchar(20) NOT NULL,
    SSN_ADVBOOK     integer NOT NULL,   -- tokens
    SSN_ADVSTART    integer NOT NULL DEFAULT 1,   -- tokens below it are priority tokens
    SSN_DURATION    integer,            -- minutes a token
    DOD_CON_STARTDT timestamp,          -- consultation start, else the session's
    PRIMARY KEY (DO_CODE, MH_CODE, CS_CODE)
);

-- AjaxRequest_Nursing.vb: laboratory results by kind, each on a line (BMC_SLNO, BMC_CNT) of a bill
CREATE TABLE PROCGROUP (
    PG_CODE   varchar(20) PRIMARY KEY,
    PGC_DESC  varchar(200) NOT NULL,
    PGN_ORDER integer NOT NULL DEFAULT 0
);

CREATE TABLE IMMNORMALVALUE (           -- normal values of a test reported with several ranges
    PD_CODE          varchar(20) NOT NULL,
    IMN_ORDER        integer NOT NULL DEFAULT 0,
    IMM_NORMVAL_DESC varchar(200),
    IMM_NORMVAL_FROM numeric NOT NULL DEFAULT 0,
    IMM_NORMVAL_TO   numeric NOT NULL DEFAULT 0
);

CREATE TABLE GTTRESULT (                -- glucose tolerance
    BMC_SLNO   varchar(20) NOT NULL,
    BMC_CNT    integer NOT NULL,
    GTN_ORDER  integer NOT NULL,
    GTC_DESC   varchar(100),
    GTC_FAST   varchar(20),
    GTC_UNIT   varchar(20),
    GTC_NORMAL varchar(50),
    GTC_URINE  varchar(20),
    GTC_URUNIT varchar(20)
);

CREATE TABLE DIFFCOUNT (                -- differential count
    BMC_SLNO   varchar(20) NOT NULL,
    BMC_CNT    integer NOT NULL,
    DCC_NEUTRO varchar(10), DCC_LYMPH varchar(10), DCC_EOSIN varchar(10), DCC_MONO varchar(10), DCC_BASO varchar(10),
    DCC_BLAST varchar(10), DCC_PMYELO varchar(10), DCC_MYELO varchar(10), DCC_MMYELO varchar(10), DCC_OTHERS varchar(100)
);

CREATE TABLE MICRORESULT (              -- culture: investigation, specimen, organisms and their growth
    BMC_SLNO  varchar(20) NOT NULL,
    BMC_CNT   integer NOT NULL,
    MIC_DESC  varchar(200),
    SMC_DESC  varchar(200),
    ORC_DESC1 varchar(200), ORC_DESC2 varchar(200), ORC_DESC3 varchar(200), ORC_DESC4 varchar(200),
    GRC_DESC1 varchar(100), GRC_DESC2 varchar(100), GRC_DESC3 varchar(100), GRC_DESC4 varchar(100)
);

CREATE TABLE MICROSENSITIVITY (         -- an antibiotic's sensitivity for each organism
    BMC_SLNO      varchar(20) NOT NULL,
    BMC_CNT       integer NOT NULL,
    ANC_DESC      varchar(200) NOT NULL,
    MRC_SEN1 varchar(5), MRC_SEN2 varchar(5), MRC_SEN3 varchar(5), MRC_SEN4 varchar(5),
    ANC_MINIMUM   varchar(20),          -- minimum zone
    MRC_OPINION   varchar(500),
    MRC_ANTITAKEN varchar(1),
    DOZE          varchar(50),
    DURATION      varchar(50)
);

CREATE TABLE HISTOPATHOLOGY (
    BMC_SLNO           varchar(20) NOT NULL,
    TSC_MAIN_PDCODESUB varchar(20) NOT NULL,   -- the procedure reported
    HPC_SPECIMEN       varchar(20) NOT NULL,
    HPD_RECVD          timestamp,
    HPD_REPORTON       timestamp,
    HPC_SITETAKEN      varchar(500),
    HPC_CLINICAL       varchar(4000),
    HPC_DIAGNOSIS      varchar(4000),
    HPC_HISTORY        varchar(4000),   -- gross description
    HPC_MICROSCOPIC    varchar(4000),
    HDC_COMMENT        varchar(4000)
);

CREATE TABLE SEMENANALYSIS (
    BMC_SLNO varchar(20) NOT NULL,
    BMC_CNT  integer NOT NULL,
    COLOUR varchar(50), VOLUME varchar(50), REACTION varchar(50), ODOUR varchar(50), LIQUIFICATION varchar(50), VISCOSITY varchar(50),
    ACT_MOTLE_FIRST varchar(20), ACT_MOTLE_SECOND varchar(20), SLUG_MOTLE_FIRST varchar(20), SLUG_MOTLE_SECOND varchar(20),
    NON_MOTLE_FIRST varchar(20), NON_MOTLE_SECOND varchar(20),
    NORMAL_FORMS varchar(20), ABNORMAL_FORMS varchar(20), GIANT_HEAD varchar(20), MICRO_HEAD varchar(20), DOUBLE_HEAD varchar(20),
    LONG_NECK varchar(20), LONG_BIFID_TAIL varchar(20),
    PUS_CELLS varchar(20), PUC_CELLS_UNIT varchar(20), PUC_CELLS_NORMAL varchar(50), RBCS varchar(20), RBCS_UNIT varchar(20), RBCS_NORMAL varchar(50),
    PARASITES varchar(20), PARASITES_UNIT varchar(20), PARASITES_NORMAL varchar(50), EPITH_CELLS varchar(20), EPITH_CELLS_UNIT varchar(20),
    EPITH_CELLS_NORMAL varchar(50), IMMATURE_CELLS varchar(20), APPROX_SPERM varchar(20), APRX_SPERM_UNIT varchar(20), APRX_SPERM_NORMAL varchar(50),
    ABS_SPERM_COUNT varchar(20), ABS_SPERM_UNIT varchar(20), ABS_SPERM_NORMAL varchar(50), FRUCT_ESTIMATION varchar(20), FRUCT_ESTIMATION_NORMAL varchar(50)
);

CREATE TABLE STOOLRESULT (
    BMC_SLNO varchar(20) NOT NULL,
    BMC_CNT  integer NOT NULL,
    SRC_PUS varchar(50), SRC_RBC varchar(50), SRC_OVA varchar(50), SRC_CYST varchar(50), SRC_TRUPO varchar(50),
    SRC_OTHERS varchar(200), SRC_OCCULT varchar(50)
);

CREATE TABLE URINEMICRO (               -- urine microscopy
    BMC_SLNO varchar(20) NOT NULL,
    BMC_CNT  integer NOT NULL,
    URC_PUS varchar(50), URC_RBC varchar(50), URC_EPITH varchar(50), URC_CRYSTAL varchar(50), URC_CAST varchar(50), URC_PARASITE varchar(50),
    REMARKS varchar(500)
);

-- Nurses' assessment (AjaxRequest.NursesAssessment.vb)
CREATE TABLE CAREDESKSETTINGS (
    MH_CODE             varchar(20) PRIMARY KEY,
    CDC_MEDHISTHEAD     varchar(100),
    CDC_PASTMEDHISTHEAD varchar(100),
    CDC_PAINSCALE       varchar(1)      -- W: Wong-Baker faces scale, else numeric scale
);

CREATE TABLE CHECKLIST (                -- dynamic forms
    CK_CODE   varchar(20) PRIMARY KEY,
    CKL_NAME  varchar(200) NOT NULL
);

CREATE TABLE DYNFORMENTRY (
    PT_NO     varchar(20) NOT NULL,
    CK_CODE   varchar(20) NOT NULL,
    DFC_OPIP  varchar(1) NOT NULL,      -- O or I
    DFD_DATE  timestamp NOT NULL
);

CREATE TABLE ALLERGYTYPE (
    AT_CODE   varchar(1) PRIMARY KEY,   -- E, F, P, S, O
    ATC_DESC  varchar(100) NOT NULL
);

CREATE TABLE PATIENTALLERGY (
    PA_SLNO         integer PRIMARY KEY,
    PT_NO           varchar(20) NOT NULL,
    PAC_TYPE        varchar(1) NOT NULL DEFAULT '',   -- D drug, X other, empty: a general note (NKA)
    IT_CODE         varchar(20),        -- drug
    AT_CODE         varchar(1),         -- other allergy's type
    PAC_OTHERALLERGY varchar(500),
    PAC_REMARKS     varchar(500)
);

CREATE TABLE PATIENTKIN (
    PT_NO       varchar(20) NOT NULL,
    VSC_SLNO    varchar(20) NOT NULL,
    PKC_CONTACTPERSON varchar(200),
    PKC_CONTACTNO     varchar(30)
);

CREATE TABLE VACCINE (
    VC_CODE   varchar(20) PRIMARY KEY,
    VCC_DESC  varchar(200) NOT NULL
);

CREATE TABLE PATIMMUNIZATION (
    PT_NO          varchar(20) NOT NULL,
    VC_CODE        varchar(20) NOT NULL,
    DO_CODE        varchar(20),
    PID_DUEDATE    timestamp,
    PID_ENDDUEDATE timestamp,
    PID_GIVENDATE  timestamp,
    PIC_REMARKS    varchar(500)
);

CREATE TABLE NURSE (
    NR_SLNO   integer PRIMARY KEY,
    NR_NAME   varchar(200) NOT NULL
);

CREATE TABLE TRIAGEMASTER (
    TSC_DEFAULT varchar(10) PRIMARY KEY,      -- triage code
    TSC_DESC    varchar(100) NOT NULL,
    TSC_COLOR   varchar(20)
);

CREATE TABLE NURSEASSESSMENT (          -- a nurse's entry of a visit; NA_CODE is its form (e.g. ERASSESSMENT)
    NA_SLNO   integer PRIMARY KEY,
    NA_CODE   varchar(20) NOT NULL,
    PT_NO     varchar(20) NOT NULL,
    VSC_SLNO  varchar(20),
    DO_CODE   varchar(20),
    MH_CODE   varchar(20),
    US_CODE   varchar(20),
    ENT_DATE  timestamp NOT NULL,
    -- notes and general information
    NURSE_NOTES varchar(4000), NAC_COMPLAINT varchar(4000), PASTHISTORY varchar(4000), NAC_FAMHISTORY varchar(4000),
    MODE_ARRIVAL varchar(1), OPC_MODE_ARRIVAL varchar(100), ACCOMPANIED varchar(1), OPC_ACCOMPANIED varchar(100),
    NAN_WAITINGINFORMED varchar(1), NAN_WAITINGTIME varchar(20),
    -- vitals
    TEMPERATURE numeric, OPN_PULSE numeric, OPN_RESPIRATION numeric, OPN_SBP numeric, OPN_DBP numeric, OPN_WEIGHT numeric,
    OPN_HEIGHT numeric, BMI numeric, NAN_BSA numeric, HR numeric, HC numeric, OPN_BIRTHWEIGHT numeric, WC numeric,
    HIP_CIRC numeric, MIDARM_CIRC numeric, HEADNECK_CIRC numeric, SPO2 numeric, CRT numeric, BLOOD_GLUCOSE numeric,
    PAINSCORE_VITAL numeric, NAC_EWS numeric,
    -- psychological (Y flags)
    CHANGE_BEHAVIOUR varchar(1), HYPERACTIVE varchar(1), PSYCHO_NONE varchar(1), WITHDRAWN varchar(1), DEPRESSION varchar(1),
    SCHOOL_ANX varchar(1), NERVOUS varchar(1), ANX varchar(1), UNCOOP varchar(1), ANGRY varchar(1), AGITATED varchar(1),
    COMBATIVE varchar(1), AGGRESSIVE varchar(1), COMMUNICATE varchar(1), CRYING varchar(1), IRRITABLE varchar(1),
    OTHER varchar(1), OPC_PHY_OTHER varchar(200),
    -- social
    OPC_LIVING varchar(100), OPC_RELATION varchar(100), OPN_NO_PEOPLE numeric, OPC_FATHER varchar(100), SMOKING varchar(1),
    NO_SIG numeric, QUIT varchar(1), QUIT_WHEN varchar(50), ALCOHOL varchar(1), NO_ALCOHOL numeric, ALCOHOLQUIT varchar(1),
    ALCOHOLQUIT_WHEN varchar(50), JOB varchar(1), EDUCATION varchar(1), INSURANCE varchar(1),
    -- pain
    PAIN varchar(1), PAIN_SCORE varchar(2), RADIATION varchar(1), RADIATION_REMARK varchar(200),
    -- nutrition
    NORMAL_DIET varchar(1), SPECIAL_DIET varchar(1), OPC_SPECIAL_DIET varchar(200), BMI_RANGE varchar(1), BREAST_FEED varchar(1),
    BREAST_FREQ varchar(50), BREAST_DURATION varchar(50), BREAST_SOLIDS varchar(1), BOTTLE_FORMULA varchar(1), BOTTLE_TYPE varchar(100),
    BOTTLE_AMOUNT varchar(50), BOTTLE_FRQ varchar(50), TUBE_FEED varchar(1), TUBE_FORMULA varchar(100), TUBE_AMOUNT varchar(50),
    TUVE_FREQ varchar(50), NAC_VEGNONVEG varchar(1),
    -- functional
    SELF_CARE varchar(1), SUPERVISION varchar(1), FEEDING varchar(1), TOILRTING varchar(1), HYGIENE varchar(1), AMBUTATION varchar(1),
    MUSCULO varchar(1), DEFORMITIES varchar(1), AMPUTEE varchar(1), CONTRACTA varchar(1), BEDRIDDEN varchar(1), ASSIST_NONE varchar(1),
    ASSIST_USE varchar(1), NUTRI_SCREEN varchar(1), NUTRI_SPECIFY varchar(200), FUNCT_SCREEN varchar(1), FUNCT_SPECIFY varchar(200),
    -- medicine history
    MEDICATION varchar(4000), NAC_PASTMEDICATION varchar(4000), IMMUN_UPTODATE varchar(1), TETANUS varchar(1), TETANUS_DATE timestamp,
    VIAGRA varchar(1),
    -- growth and development (2 met, 3 not met)
    SOCIAL_SMILE varchar(1), TEETH varchar(1), SAT varchar(1), WALK varchar(1), WORDS varchar(1), SENTENCE varchar(1), TOILET varchar(1),
    NAC_VISITWITHIN42TO75 varchar(1),
    -- triage, respiration, breath sounds, LMP, diabetic self care
    TRIAGE_DATE timestamp, TRIAGE varchar(1), RESP_TYPE varchar(1), RESP_REMARKS varchar(200), RESP_PEFR numeric,
    BREATH_NORMAL varchar(1), BREATH_RIGHT varchar(100), BREATH_LEFT varchar(100),
    LMP_DATE timestamp, LMP_WEEKS numeric, LMP_OTHER varchar(1), LMP_REMARKS varchar(200),
    BG_CODE numeric, BG_DESC varchar(200), INJ_CODE numeric, INJ_DESC varchar(200), NEE_CODE numeric, NEE_DESC varchar(200),
    IN_CODE numeric, IN_DESC varchar(200),
    -- neurological
    NEURO_ALERT varchar(1), NEURO_PAIN varchar(1), NEURO_VOICE varchar(1), NEURO_UNRESPONSE varchar(1), CHANGE_VISION varchar(1),
    CHANGE_HEARING varchar(1), CHANGE_SPEAKING varchar(1), CHANGE_AMBULATION varchar(1), CHANGE_OTHER varchar(1),
    CHANGE_REMARKS varchar(200), NAN_EYEOPENING numeric, NAN_MOTORRESPONSE numeric, NAN_VERBALRESPONSE numeric, NEURO_GCS numeric,
    -- emergency registration
    NAD_ATTENDDATETIME timestamp, NAD_INFORMDATE timestamp, NAC_ATTENDDOCODE varchar(20), NAC_TRIAGENURSE integer,
    NAD_TRIAGENURSEDATE timestamp, NAC_ERNURSERECEIVED integer, NAD_ERNURSEDATE timestamp, FILE_REQUEST varchar(1),
    NAC_LOCATION varchar(100),
    -- obstetric
    NAN_GRAVIDA numeric, NAN_ABORTION numeric, NAC_ALIVE varchar(10), NAN_PARA numeric,
    -- investigations
    NAC_LAB varchar(1000), NAC_XRAY varchar(1000), NAC_ECG varchar(1000), NAC_REFERAL varchar(1000), NAC_OTHERS varchar(1000),
    -- admission / discharge
    NAC_LWBS varchar(1), NAC_ADMISSIONTO varchar(100), NAD_ADMDISTIME varchar(30), NAC_DISCHARGETO varchar(6),
    NAC_ERDISCHARGEBY varchar(1), NAC_PRESCRIPTION varchar(1), NAC_SICKLEAVE varchar(1), NAC_ATTESTED varchar(1),
    NAC_INSTRUCTIONGIVEN varchar(1), NAC_INSTRUCTIONS varchar(6),
    NAD_ARRIVALTIME timestamp           -- ER arrival
);

CREATE TABLE PAINCHARACTER (
    NCH_CODE  varchar(20) PRIMARY KEY,
    NCHC_DESC varchar(100) NOT NULL
);

CREATE TABLE NURSEPAIN (                -- pain sites of an entry; NCH_CODE holds character codes, comma separated
    NA_CODE      varchar(20) NOT NULL,
    NA_SLNO      integer NOT NULL,
    NP_SLNO      integer NOT NULL,
    NP_LOCATION  varchar(100),
    NP_INTENSITY varchar(50),
    NCH_CODE     varchar(100),
    NP_FREQ      varchar(50),
    NP_DURATION  varchar(50),
    NP_RADIATION varchar(100)
);

CREATE TABLE NURSECATEGORY (            -- functional assessment categories
    NC_CODE   varchar(20) PRIMARY KEY,
    NC_DESC   varchar(200) NOT NULL
);

CREATE TABLE NURSEFUNCTIONAL (
    NA_CODE   varchar(20) NOT NULL,
    NA_SLNO   integer NOT NULL,
    SLNO      integer NOT NULL,
    NC_CODE   varchar(20) NOT NULL,
    NF_SCORE  numeric,
    NF_DESC   varchar(200)
);

CREATE TABLE NURSEREPORT (
    NA_CODE   varchar(20) NOT NULL,
    NA_SLNO   integer NOT NULL,
    NRD_DATE  timestamp NOT NULL,
    NRC_DESC  varchar(4000),
    US_CODE   varchar(20)
);

CREATE TABLE NURSEPROC (                -- nursing procedures done in an entry
    NA_SLNO   integer NOT NULL,
    PD_CODE   varchar(20) NOT NULL
);

CREATE TABLE OPCONSULT (                -- an out-patient (or ER) consultation
    OPN_KEY    integer PRIMARY KEY,
    PT_NO      varchar(20) NOT NULL,
    VSC_SLNO   varchar(20) NOT NULL,
    DO_CODE    varchar(20),
    MH_CODE    varchar(20),
    OPC_CANCEL varchar(1) NOT NULL DEFAULT 'N'
);

CREATE TABLE ERMEDICATION (             -- medicines given in the ER on a consultation
    OPN_KEY      integer NOT NULL,
    IT_CODE      varchar(20) NOT NULL,
    ERC_DOSAGE   varchar(20),
    ERC_UOM      varchar(20),
    ERC_ROUTE    varchar(50),
    DO_CODE      varchar(20),           -- ordered by
    ERD_EDITTIME timestamp NOT NULL,
    ERD_GIVENTIME timestamp,
    ERC_GIVENBY  varchar(20),           -- users
    ERC_CHECKEDBY varchar(20)
);

CREATE TABLE ERINFUSION (
    OPN_KEY      integer NOT NULL,
    IT_CODE      varchar(20) NOT NULL,  -- fluid
    EID_ORDERDATE timestamp NOT NULL,
    EIC_INFTIME  varchar(20),
    EIC_ADDITIVES varchar(200),
    DO_CODE      varchar(20),
    EID_STARTTIME timestamp,
    EID_ENDTIME  timestamp,
    EIC_GIVENBY  varchar(20),
    EIC_CHECKEDBY varchar(20)
);

-- ER discharge summary (AjaxRequest.ERDischargeSummary.vb)
CREATE TABLE OPDIAGNOSIS (
    PT_NO       varchar(20) NOT NULL,
    OPN_KEY     integer NOT NULL,
    DO_CODE     varchar(20),
    ICD_CODE    varchar(20) NOT NULL,
    ICD_DESC    varchar(500),
    ICD_VERSION varchar(10),
    ICD_LEVEL   integer NOT NULL,       -- 1 principal, 2 secondary
    ICD_TYPE    integer NOT NULL        -- 1 provisional
);

CREATE TABLE OPDISCHARGE (              -- ER discharge of a visit
    PT_NO       varchar(20) NOT NULL,
    VSC_SLNO    varchar(20) NOT NULL,
    DO_CODE     varchar(20),
    MH_CODE     varchar(20),
    ODC_DISDATE timestamp,
    ODC_ADMISSIONREASON varchar(4000),
    ODC_COMORBID        varchar(4000),
    ODC_FINDINGS        varchar(4000),
    ODC_DISCHARGECONDITION varchar(4000),
    ODC_FOLLOWUPAPPREQ  varchar(1),     -- Y, N
    ODC_MEDICATIONINSTRUCTION varchar(1),
    ODC_DIETINSTRUCTION varchar(1),
    ODC_HOMECAREINSTRUCTION varchar(1),
    ODC_TRANSPORTATIONMODE varchar(2),  -- 1 own transport, 4 ambulance, else others
    ODC_TRANSPORTATIONOTHDESC varchar(200),
    ODC_OTHERINSTRUCTION varchar(4000)
);

-- CSSD, dialysis and physiotherapy appointments (AjaxRequest.CssdDialysisPhysioAppointments.vb)
CREATE TABLE CSSDBOOKING (
    CBN_SLNO          integer PRIMARY KEY,
    EQ_CODE           varchar(20) NOT NULL,   -- equipment
    CBD_STARTTIME     timestamp NOT NULL,
    CBD_ENDTIME       timestamp NOT NULL,
    CBC_REMARKS       varchar(500),
    CBC_ENTUSER       varchar(20),
    CBC_CANCEL        varchar(1) NOT NULL DEFAULT 'N',
    CBC_CANCELREMARKS varchar(500)
);

CREATE TABLE DIALYSISVISIT (
    DV_SLNO   integer NOT NULL,
    PT_NO     varchar(20) NOT NULL,
    DO_CODE   varchar(20) NOT NULL,
    DVD_DATE  timestamp NOT NULL
);

CREATE TABLE DIALBOOKING (              -- the patient's details as booked
    DBN_SLNO        integer PRIMARY KEY,
    DV_SLNO         integer NOT NULL,
    PT_NO           varchar(20) NOT NULL DEFAULT '',
    DBC_PTNAME      varchar(200),
    DBC_PTSEX       varchar(1),
    DBD_PTDOB       timestamp,
    DBC_PTADD1      varchar(200),
    DBC_PTEMAIL     varchar(100),
    DBC_PTMOBILE    varchar(20),
    DBD_BOOKDATE    timestamp NOT NULL,
    DBD_BOOKFRMTIME timestamp NOT NULL,
    DBD_BOOKTOTIME  timestamp NOT NULL,
    DBC_CONFIRM     varchar(1) NOT NULL DEFAULT 'N',
    DBC_MARK        varchar(1) NOT NULL DEFAULT 'N',   -- arrived
    DBD_ENTDATE     timestamp,
    DBD_EDITDATE    timestamp
);

CREATE TABLE PHYSIOAPPOINTMENT (
    PAN_SLNO     integer PRIMARY KEY,
    PT_NO        varchar(20) NOT NULL DEFAULT '',
    PTC_PTNAME   varchar(200),
    PTC_SEX      varchar(1),
    PTD_DOB      timestamp,
    PTC_ADD1     varchar(200),
    PTC_EMAIL    varchar(100),
    PTC_MOBILE   varchar(20),
    DO_CODE      varchar(20) NOT NULL DEFAULT '',
    PAD_BOOKDATE timestamp NOT NULL,
    PAD_FROMTIME timestamp NOT NULL,
    PAD_TOTIME   timestamp NOT NULL,
    PTC_CONFIRM  varchar(1) NOT NULL DEFAULT 'N',
    PTC_MARK     varchar(1) NOT NULL DEFAULT 'N',   -- arrived
    PAD_ENTDATE  timestamp NOT NULL,
    PAD_EDITDATE timestamp,
    US_CODE      varchar(20) NOT NULL   -- last edited by
);

-- Module notifications (AjaxRequest.Notifications.vb)
CREATE TABLE OUTSIDEPROCEDURE (         -- results of tests done outside, a row per result line
    BMC_SLNO   varchar(20) NOT NULL,
    PT_NO      varchar(20) NOT NULL,
    PD_CODE    varchar(20) NOT NULL,
    OPC_PARAM  varchar(100),
    DO_CODE    varchar(20),
    VSC_SLNO   varchar(20),
    NS_CODE    varchar(20),
    OPC_OPIP   varchar(1) NOT NULL,     -- O or I
    OPD_DATE   timestamp NOT NULL,
    OPN_STATUS integer NOT NULL DEFAULT 0   -- 1: result ready
);

CREATE TABLE MEDAPPROVAL (              -- medicines waiting for the doctor's approval
    MA_SLNO    integer PRIMARY KEY,
    PT_NO      varchar(20) NOT NULL,
    DO_CODE    varchar(20) NOT NULL,
    IT_CODE    varchar(20) NOT NULL,
    MAC_STATUS varchar(1) NOT NULL DEFAULT 'P'   -- P pending, A approved, R rejected
);

CREATE TABLE INSQUERY (                 -- insurance queries to a doctor
    IQ_SLNO     integer PRIMARY KEY,
    PT_NO       varchar(20) NOT NULL,
    DO_CODE     varchar(20) NOT NULL,
    IQC_MODULE  varchar(5) NOT NULL,
    IQC_QUERY   varchar(1000),
    IQC_REPLIED varchar(1) NOT NULL DEFAULT 'N'
);

CREATE TABLE STOPCONSULTREQ (           -- requests to stop a doctor's consultation for a day
    SC_SLNO    integer PRIMARY KEY,
    MH_CODE    varchar(20) NOT NULL,
    DO_CODE    varchar(20) NOT NULL,
    SCD_DATE   date NOT NULL,
    SCC_STATUS varchar(1) NOT NULL DEFAULT 'P'
);

CREATE TABLE VISITREQUISITION (
    VR_SLNO    integer PRIMARY KEY,
    PT_NO      varchar(20) NOT NULL,
    MH_CODE    varchar(20) NOT NULL,
    VRC_TYPE   varchar(1) NOT NULL,     -- V: visit
    VRC_MODULE varchar(5) NOT NULL,
    VRD_DATE   timestamp NOT NULL,
    VRC_STATUS varchar(1) NOT NULL DEFAULT 'P'
);

CREATE TABLE PROCREQUISITION (
    PR_SLNO    integer PRIMARY KEY,
    PT_NO      varchar(20) NOT NULL,
    MH_CODE    varchar(20) NOT NULL,
    PD_CODE    varchar(20) NOT NULL,
    PRD_DATE   timestamp NOT NULL,
    PRC_STATUS varchar(1) NOT NULL DEFAULT 'P'
);

CREATE TABLE WASHINGLIST (              -- laundry washing lists
    WL_SLNO    integer PRIMARY KEY,
    MH_CODE    varchar(20) NOT NULL,
    WLD_DATE   timestamp NOT NULL,
    WLC_STATUS varchar(1) NOT NULL DEFAULT 'S'   -- S sent, A accepted, R rejected
);

-- AjaxRequest.DictionaryQualityChatDrugInfo.vb, AjaxRequest.DrugInteraction.vb: quality incidents, user menus, chat and the drug database mapping
CREATE TABLE INCIDENTMASTER (           -- incident categories
    IM_CODE   varchar(20) PRIMARY KEY,
    IMC_DESC  varchar(200) NOT NULL
);

CREATE TABLE INCIDENTTYPE (
    ID_CODE   varchar(20) PRIMARY KEY,
    IDC_DESC  varchar(200) NOT NULL,
    IM_CODE   varchar(20) NOT NULL
);

CREATE TABLE HOSPLOCATION (
    HL_CODE      varchar(20) PRIMARY KEY,
    HLC_LOCATION varchar(200) NOT NULL
);

CREATE TABLE INCIDENTREPORT (
    IR_NO            varchar(20) PRIMARY KEY,
    IRD_DATE         timestamp NOT NULL,
    IM_CODE          varchar(20),
    ID_CODE          varchar(20),
    HL_CODE          varchar(20),
    IRC_CONCERNEDHOD varchar(20),       -- none: not yet sent to a head of department
    INDSTATUS        varchar(1) NOT NULL DEFAULT 'E'   -- E entered
);

CREATE TABLE MENUMASTER (
    CMENU_UNIQUEID varchar(50) PRIMARY KEY,
    CMENU_DESC     varchar(200),
    CMENU_MODULE   varchar(10) NOT NULL,  -- QA quality, LD laundry, ...
    CMENU_TYPE     varchar(1) NOT NULL,   -- S screen
    CMENU_PARENTID varchar(50)
);

CREATE TABLE USERMENU (                 -- the menus a user holds in a hospital
    MH_CODE        varchar(20) NOT NULL,
    US_CODE        varchar(20) NOT NULL,
    CMENU_UNIQUEID varchar(50) NOT NULL,
    PRIMARY KEY (MH_CODE, US_CODE, CMENU_UNIQUEID)
);

CREATE TABLE USERCHAT (
    UCC_ID        integer PRIMARY KEY,
    US_CODE       varchar(20) NOT NULL,   -- sender
    MH_CODE       varchar(20) NOT NULL,
    UCC_TOUSCODE  varchar(20),
    UCC_MESSAGE   varchar(4000) NOT NULL,
    UCC_GROUPCHAT varchar(1) NOT NULL DEFAULT 'N',
    UCC_VIEWED    varchar(1) NOT NULL DEFAULT 'N',
    UCD_DATE      timestamp NOT NULL
);

CREATE TABLE DRUGDBMAPPING (            -- our generics and items to the drug database's codes
    DDB_TYPE     varchar(20) NOT NULL,    -- generic, item
    DDB_CODE     varchar(20) NOT NULL,
    DDB_EXTERNAL varchar(1) NOT NULL DEFAULT 'N',  -- Y: an external medicine
    DDB_TSIC     varchar(20) NOT NULL
);

CREATE TABLE PATDRUGALLERGY (
    PT_NO       varchar(20) NOT NULL,
    DDA_CODE    varchar(20) NOT NULL,     -- the drug database's allergy code
    PDA_REMARKS varchar(500)
);

-- Out-patient visits: AjaxRequest.CareDeskPatients.vb, AjaxRequest.OutPatientList.vb
CREATE TABLE VISIT (
    VSC_SLNO         varchar(20) PRIMARY KEY,
    PT_NO            varchar(20) NOT NULL,
    DO_CODE          varchar(20) NOT NULL,
    VSD_DATE         timestamp NOT NULL,      -- arrival
    VSC_STATUS       varchar(1) NOT NULL,     -- P arrived, A/B pre-consult, S being seen, C consulted, O completed, R reopened, ...
    VSC_FIRST        varchar(10),             -- N new, F first, R revisit, R[IP]
    VSC_ENT          varchar(1),              -- N new, C converted reference
    VSC_USER         varchar(20),             -- registered by
    VSN_TOKEN        integer,
    VSD_APPTIME      timestamp,               -- appointment time
    VSD_CONSULTSTART timestamp,
    VSC_RESULTREADY  varchar(1) NOT NULL DEFAULT 'N',
    VSC_REOPENSTATUS varchar(1) NOT NULL DEFAULT 'N',   -- R reopened, C re-consulted
    VSC_OBSERVATION  varchar(1),              -- Y in observation, D discharged from it
    VSC_ROOM         varchar(50),             -- observation room and bed
    VSC_BED          varchar(50),
    VSC_TRIAGE       varchar(10),
    INS_SLNO         varchar(20),             -- insurance
    SC_CODE          varchar(20),             -- scheme
    VSC_EMERGENCY    varchar(1),
    VSC_MLC          varchar(1),
    VSC_FOLLOWUP     varchar(1),
    VSC_TELECONSULT  varchar(1),
    VSC_RECONSULT    varchar(1) NOT NULL DEFAULT 'N',
    VSN_SERIALNO     integer,
    CS_CODE          varchar(20),             -- session
    APBK_SLNO        integer,                 -- the booking it came from
    CR_CODE          varchar(20)              -- consulting room
);

CREATE TABLE CONSULTROOM (
    CR_CODE   varchar(20) PRIMARY KEY,
    CRC_DESC  varchar(100) NOT NULL
);

CREATE TABLE DOCREMARKS (                      -- a doctor's remarks on a patient
    PT_NO       varchar(20) NOT NULL,
    DO_CODE     varchar(20) NOT NULL,
    DRC_REMARKS varchar(2000)
);
