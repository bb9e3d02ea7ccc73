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
    DOC_CASUALTY varchar(1) NOT NULL DEFAULT 'N' -- casualty (emergency) doctor
);

CREATE VIEW VW_DOCTOR AS SELECT DO_CODE, DOC_NAME, DP_CODE, MH_CODE, DOC_NONCON FROM DOCTOR;

CREATE TABLE DOCLEAVE (
    DO_CODE   varchar(20) NOT NULL,
    DO_DATE   date NOT NULL,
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
    PTC_MOBILE varchar(20),
    PTC_PTTYPE varchar(2),              -- VI: VIP, VV: VVIP
    PTC_LOPHONE varchar(20),
    PTC_SCANNED varchar(1)              -- Y: has attached files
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
    EAD_DISC      timestamp             -- discharged on
);

CREATE TABLE USERS (
    US_CODE   varchar(20) PRIMARY KEY,
    USC_NAME  varchar(100) NOT NULL,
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
    CS_CODE              varchar(20),   -- session
    APBK_APPFROM         timestamp,     -- slot start
    APBK_APPTOKEN        integer,
    APBK_PTMOBILE        varchar(20),
    APBK_APPCONFIRM      varchar(1) NOT NULL DEFAULT 'N',
    APBK_APPARRIVALMARK  varchar(1) NOT NULL DEFAULT 'N',
    ADC_TELECONSULT      varchar(1)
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
    NS_CODE   varchar(20)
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
    OU_CODE   varchar(20) NOT NULL      -- outlet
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
    PDC_ALIASNAME varchar(60)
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
    PRIMARY KEY (BCSH_SLNO, BCSD_FINALBAGNO)
);

-- Settings
CREATE TABLE HOSPITALSETTINGS (
    HSC_WEBIMAGEPATH varchar(200),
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
    BMD_COLL   timestamp                 -- sample collected on
);

CREATE TABLE TESTRESULT (
    BMC_SLNO      varchar(20) NOT NULL,
    PD_CODE       varchar(20) NOT NULL,  -- the procedure billed
    TSC_PDCODESUB varchar(20),           -- its test, for a group
    TSC_RESULT    varchar(500),
    TSC_FLAG      varchar(1) NOT NULL DEFAULT 'N',   -- N normal, A abnormal, P panic
    TSD_CHECKDATE timestamp,             -- completed on
    TSC_DOCVIEWED varchar(1) NOT NULL DEFAULT 'N'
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
    TMC_DESC    varchar(4000)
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

-- Out-patient visits: AjaxRequest.10
CREATE TABLE SCHEME (
    SC_CODE   varchar(20) PRIMARY KEY,
    SCC_NAME  varchar(200) NOT NULL
);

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

CREATE TABLE TRIAGEMASTER (
    TSC_DEFAULT varchar(10) PRIMARY KEY,      -- triage code
    TSC_DESC    varchar(100) NOT NULL,
    TSC_COLOR   varchar(20)
);

-- Out-patient and appointment list of the EMR: AjaxRequest.5
CREATE TABLE CONSULTSESSION (
    CS_CODE   varchar(20) PRIMARY KEY,
    CSC_DESC  varchar(100) NOT NULL,
    CSC_ALIAS varchar(20),
    CSN_STIME timestamp                       -- start time
);

CREATE TABLE CONSULTROOM (
    CR_CODE   varchar(20) PRIMARY KEY,
    CRC_DESC  varchar(100) NOT NULL
);

CREATE TABLE DOCTOKENSETTINGS (                -- a doctor's token session in a hospital
    DO_CODE         varchar(20) NOT NULL,
    MH_CODE         varchar(20) NOT NULL,
    CS_CODE         varchar(20) NOT NULL,
    SSN_DURATION    integer,                  -- minutes a token
    DOD_CON_STARTDT timestamp,                -- the doctor's own start
    PRIMARY KEY (DO_CODE, MH_CODE, CS_CODE)
);

CREATE TABLE DOCREMARKS (                      -- a doctor's remarks on a patient
    PT_NO       varchar(20) NOT NULL,
    DO_CODE     varchar(20) NOT NULL,
    DRC_REMARKS varchar(2000)
);
