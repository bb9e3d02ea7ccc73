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
    DOC_MODULES varchar(50)             -- modules the doctor works in, e.g. 'CD,OP'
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
    NT_CODE    varchar(20)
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
    USC_NAME  varchar(100) NOT NULL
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
    APBK_APPCANCELREMARK varchar(500)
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
    HSC_DEFAULTUNITOFTEMP varchar(1)    -- F or C
);

CREATE TABLE DOCTORSETTINGS (
    DO_CODE                 varchar(20) PRIMARY KEY,
    DSC_ENABLETEXTSELECTION varchar(1) NOT NULL DEFAULT 'N'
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

-- Nurses' assessment (ajaxrequest.9)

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
    TR_CODE     varchar(20) PRIMARY KEY,
    TRC_NAME    varchar(100) NOT NULL,
    TRC_DEFAULT varchar(1) NOT NULL     -- the triage code (E, U, L, N, I, O, W, D, R) it stands for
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

-- ER discharge summary (AjaxRequest.23)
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
