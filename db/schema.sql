-- CAS tables, named and columned as the pages and the BLL queries read them.

CREATE TABLE DEPARTMENT (
    DP_CODE   varchar(20) PRIMARY KEY,
    DPC_DESC  varchar(200) NOT NULL,
    DP_TYPE   varchar(1)                -- P: physiotherapy
);

CREATE TABLE DOCTOR (
    DO_CODE   varchar(20) PRIMARY KEY,
    DOC_NAME  varchar(200) NOT NULL,
    DP_CODE   varchar(20) REFERENCES DEPARTMENT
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
    PHY_ENDDATE   timestamp NOT NULL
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
