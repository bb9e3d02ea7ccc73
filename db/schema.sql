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
    DOC_NONCON varchar(50)              -- non-consulting weekdays, e.g. 'SAT,SUN'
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
    PTD_DOB    timestamp
);

CREATE TABLE INPATIENT (
    IP_NO     varchar(20) PRIMARY KEY,
    PT_NO     varchar(20) NOT NULL,
    IPD_DATE  timestamp NOT NULL,       -- admitted on
    MH_CODE   varchar(20)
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
    DP_CODE     varchar(20)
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
    ITC_DESC  varchar(200) NOT NULL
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
