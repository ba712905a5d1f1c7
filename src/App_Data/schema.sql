-- Schema of the EMR tables that the discharge summary page reads (PostgreSQL 15).
-- Loaded by start.sh into a new database; no sample rows.

-- ==== hospital, doctors, settings, rights, portal, billing, patients, admissions ====

-- Hospital/clinic master (MH_CODE = the session's HoCode) with the hospital's settings.
CREATE TABLE hospital (
    MH_CODE                  varchar(20) PRIMARY KEY,
    MHC_DESC                 varchar(200) NOT NULL,          -- name
    MHC_TYPE                 char(1) NOT NULL DEFAULT 'H',   -- H hospital, C clinic
    MHC_ADDRESS1             varchar(200),
    MHC_ADDRESS2             varchar(200),
    MHC_ADDRESS3             varchar(200),
    MHC_ADDRESS4             varchar(200),
    MHC_PHONE                varchar(50),
    MHC_EMAIL                varchar(100),
    MHC_DIGITALBILL          char(1) NOT NULL DEFAULT 'N',
    MHD_DSACCESSFROM         date,                           -- summaries of admissions before it need the right
    MHC_DRQUALNEWLINE        char(1) NOT NULL DEFAULT 'N',
    MHC_LOADHOSPHEADINDS     char(1) NOT NULL DEFAULT 'N',
    MHC_DSAPPRDATEASDISDATE  char(1) NOT NULL DEFAULT 'N',
    MHC_WEBIMAGEPATH         varchar(300)
);

CREATE TABLE department (
    DP_CODE                  varchar(20) PRIMARY KEY,
    DPC_DESC                 varchar(200) NOT NULL,
    DPC_HEADDISSUMMPRINT     varchar(200)                    -- the summary's department heading
);

CREATE TABLE speciality (
    SP_CODE                  varchar(20) PRIMARY KEY,
    SPC_DESC                 varchar(200) NOT NULL
);

CREATE TABLE doctor_type (
    DT_CODE                  varchar(20) PRIMARY KEY,
    DTC_DESC                 varchar(200) NOT NULL
);

CREATE TABLE doctor (
    DO_CODE                  varchar(20) PRIMARY KEY,
    DOC_NAME                 varchar(200) NOT NULL,
    DOC_QUAL                 varchar(200),
    DOC_REGNO                varchar(50),
    DOC_SIG                  bytea,                          -- signature image
    DT_CODE                  varchar(20) REFERENCES doctor_type,
    DP_CODE                  varchar(20) REFERENCES department,
    SP_CODE                  varchar(20) REFERENCES speciality,
    MH_CODE                  varchar(20) REFERENCES hospital
);

CREATE TABLE doctor_settings (
    DO_CODE                  varchar(20) PRIMARY KEY REFERENCES doctor,
    DRC_DIRECTOPDNUMBER      varchar(50),
    DRC_ENABLETEXTSELECTION  char(1) NOT NULL DEFAULT 'N'
);

CREATE TABLE users (
    USC_CODE                 varchar(20) PRIMARY KEY,
    USC_NAME                 varchar(100) NOT NULL
);

CREATE TABLE menu (
    CMENU_UNIQUEID           varchar(50) PRIMARY KEY,        -- e.g. ALLOW_ACCESS_SUMMARY
    CMENU_MODULE             varchar(20) NOT NULL,           -- e.g. DS
    CMENU_TYPE               char(1) NOT NULL                -- e.g. S
);

-- A user's menu rights in a hospital (USC_CODE = the session's UserCode).
CREATE TABLE user_menu (
    MH_CODE                  varchar(20) NOT NULL REFERENCES hospital,
    USC_CODE                 varchar(20) NOT NULL,
    CMENU_UNIQUEID           varchar(50) NOT NULL REFERENCES menu,
    PRIMARY KEY (MH_CODE, USC_CODE, CMENU_UNIQUEID)
);

CREATE TABLE portal_settings (
    MH_CODE                  varchar(20) PRIMARY KEY REFERENCES hospital,
    PSC_DEFPORTALUSCODE      varchar(20) NOT NULL REFERENCES users
);

CREATE TABLE patient (
    PT_NO                    varchar(30) PRIMARY KEY,
    PTC_NAME                 varchar(200) NOT NULL,
    PTC_SEX                  char(1),                        -- M, F
    PTD_DOB                  date,
    PTC_ADDRESS1             varchar(200),
    PTC_ADDRESS2             varchar(200),
    PTC_ADDRESS3             varchar(200),
    PTC_LOPHONE              varchar(50),
    PTC_MOBILE               varchar(50),
    PTC_EMAIL                varchar(100)
);

-- Where the patient's scanned files are served from.
CREATE TABLE scanned_file_path (
    PT_NO                    varchar(30) PRIMARY KEY REFERENCES patient,
    SFC_HTTPPATH             varchar(300)
);

-- Admissions.
CREATE TABLE inpatient (
    IP_NO                    varchar(30) PRIMARY KEY,
    INPATIENT_ID             serial UNIQUE,
    PT_NO                    varchar(30) NOT NULL REFERENCES patient,
    DO_CODE                  varchar(20) REFERENCES doctor,  -- admitting doctor
    MH_CODE                  varchar(20) REFERENCES hospital,
    IPD_ADMITDATE            timestamp NOT NULL,
    IPD_DISCHARGEDATE        timestamp,
    IPD_BILLDATE             timestamp,
    IPD_RELEASEDATE          timestamp,                      -- actual release
    IPC_NURSINGSTATION       varchar(100),
    IPC_BEDNO                varchar(30)
);

CREATE TABLE inpatient_surgery (
    SU_SLNO                  serial PRIMARY KEY,
    INPATIENT_ID             integer NOT NULL REFERENCES inpatient (INPATIENT_ID),
    SUD_DATE                 timestamp NOT NULL
);

-- ==== discharge summaries ====

-- One row per discharge summary (header + the old-style section texts). The column names are the
-- ones the page reads from IPDischargeBLL.LoadDischargeSummary; a template row's DTC_DBCOLUMNNAME
-- names one of them (the method returns every column of this table).
CREATE TABLE discharge_summary (
    ds_slno                bigserial PRIMARY KEY,
    ip_no                  varchar(20) NOT NULL,
    pt_no                  varchar(20) NOT NULL,
    do_code                varchar(20) NOT NULL,          -- doctor (unit) the summary belongs to
    cv_slno                bigint,                        -- consultation visit serial
    tr_slno                bigint,                        -- transfer serial (UpdateTrslno)
    dsc_mhcode             varchar(20),                   -- hospital code
    entrymode              char(1),                       -- 'N': new-style entry (notes per template section)
    deathregdate           timestamp,                     -- set: death summary
    disdate                timestamp,                     -- discharge date written on the summary
    approved               char(1) NOT NULL DEFAULT 'N',
    aprvd_date             timestamp,
    preparedcode           varchar(20),                   -- doctor code, or employee code when dsc_empprepared = 'Y'
    dsc_empprepared        char(1) NOT NULL DEFAULT 'N',
    signedcode             varchar(20),
    approvedcode           varchar(20),
    dsc_signauth           char(1) NOT NULL DEFAULT 'N',  -- 'Y': approved with the approver's signature
    ref_do_code            varchar(20),                   -- referring doctor
    seniorres_do_code      varchar(20),                   -- senior resident (SeniorResDrName)
    dsc_diagnosis          text,
    presentill             text,
    pastmedhist            text,
    riskfactors            text,
    investigatesummary     text,
    dsc_clinicalsummary    text,
    dsc_clinical           text,
    physicalexam           text,
    xrayfind               text,
    suturermdate           timestamp,
    plasterrmdate          timestamp,
    discussion             text,
    dsc_course             text,
    treatment              text,
    dsc_preoperative       text,
    dsc_postopcourse       text,
    opnnotes               text,
    dsc_operprocd          text,
    dsc_dischargecondition text,
    dsc_advice             text,
    reviewdate             timestamp,
    dsn_reviewdays         integer,
    dsn_reviewtype         integer,                       -- 0 / 1
    dsn_diabetic           integer,                       -- 0 normal, 1 diabetic, 2 CRF
    dsn_k                  integer,
    dsn_protien            integer,
    dsn_salt               integer,
    dsn_cals               integer,
    dsn_fluids             integer,
    dsn_printcount         integer NOT NULL DEFAULT 0     -- copies printed
);
CREATE INDEX discharge_summary_ip ON discharge_summary (ip_no);
CREATE INDEX discharge_summary_pt ON discharge_summary (pt_no);

-- The panel of doctors printed on a summary: one row per (main doctor, doctor listed). The main doctor's
-- own row has asst_do_code = do_code; his assistants follow with their own codes. docrank orders the
-- main doctors (and LeftRight=Y splits them by its parity); leftright is the side chosen at entry.
CREATE TABLE discharge_doctor (
    ds_slno      bigint      NOT NULL,
    do_code      varchar(20) NOT NULL,
    asst_do_code varchar(20) NOT NULL,
    docrank      integer     NOT NULL DEFAULT 0,
    leftright    varchar(5)  NOT NULL DEFAULT 'LEFT',   -- LEFT / RIGHT
    PRIMARY KEY (ds_slno, do_code, asst_do_code)
);

-- Final diagnoses of a summary; odn_report 1 marks a provisional ("?") diagnosis.
CREATE TABLE discharge_diagnosis (
    odn_slno   serial PRIMARY KEY,
    ds_slno    bigint       NOT NULL,
    icd_code   varchar(20)  NOT NULL,
    icc_desc   varchar(300) NOT NULL,
    odn_report integer      NOT NULL DEFAULT 0
);

-- A patient's recorded allergies.
CREATE TABLE patient_allergy (
    al_slno serial PRIMARY KEY,
    pt_no   varchar(20)  NOT NULL,
    meddesc varchar(300) NOT NULL
);

-- Surgeries written on a summary.
CREATE TABLE discharge_surgery (
    sg_slno       serial PRIMARY KEY,
    ds_slno       bigint       NOT NULL,
    surgdate      timestamp,
    surgname      varchar(300) NOT NULL,
    speciality    varchar(100),
    operfindings  text,
    description   text,
    postoperdiagn text
);

-- Medicines advised on discharge; multidosemark 'Y': the doses are in discharge_medicine_dose.
CREATE TABLE discharge_medicine (
    md_slno        serial PRIMARY KEY,
    ds_slno        bigint       NOT NULL,
    itemcode       varchar(20)  NOT NULL,
    brand_name     varchar(200) NOT NULL,
    dsc_medicine   varchar(200),                     -- generic name
    multidosemark  char(1)      NOT NULL DEFAULT 'N',
    uomalias       varchar(20),
    vsn_qty        numeric      DEFAULT 0,  -- dose
    frequency      varchar(50),
    route          varchar(50),
    dsn_days       integer      DEFAULT 0,
    periodtypedesc varchar(20),
    dsn_number     numeric      DEFAULT 0,  -- quantity
    remarks        varchar(300)
);

CREATE TABLE discharge_medicine_dose (
    ds_slno             bigint      NOT NULL,
    itemcode            varchar(20) NOT NULL,
    dose_no             integer     NOT NULL,
    itemmultidose       numeric     NOT NULL,
    itemmultifreq       varchar(50),
    itemmultiperiod     integer,
    itemmultiperioddays varchar(20),
    PRIMARY KEY (ds_slno, itemcode, dose_no)
);

-- Other advice (items outside the pharmacy list), printed when the summary has no advice text.
CREATE TABLE discharge_other_advice (
    ds_slno           bigint       NOT NULL,
    othitemslno       integer      NOT NULL,
    othmedname        varchar(200),
    othdosage         numeric      DEFAULT 0,
    othfreq           varchar(50),
    othroute          varchar(50),
    othremark         varchar(300),
    othperiod         integer      DEFAULT 0,
    othperiodtypedesc varchar(20),
    PRIMARY KEY (ds_slno, othitemslno)
);

-- Death record of an admission; do_code is the doctor who declared the death.
CREATE TABLE death_detail (
    pt_no                varchar(20) NOT NULL,
    ip_no                varchar(20) NOT NULL,
    drc_type             text,                          -- immediate cause
    drc_antecedent_cause text,
    drc_underlying_cause text,
    do_code              varchar(20),
    PRIMARY KEY (pt_no, ip_no)
);

-- Medico-legal case register.
CREATE TABLE mlc_register (
    mlcslno varchar(20) PRIMARY KEY,
    pt_no   varchar(20) NOT NULL,
    ip_no   varchar(20) NOT NULL
);

-- Staff who are not doctors (a summary prepared by an employee: dsc_empprepared = 'Y').
CREATE TABLE employee (
    emp_code varchar(20)  PRIMARY KEY,
    emp_name varchar(100) NOT NULL
);

-- The print template file (under html/) of a department and speciality.
CREATE TABLE dept_html_format (
    dp_code          varchar(20)  NOT NULL,
    sp_code          varchar(20)  NOT NULL,
    ddc_htmlfilename varchar(200) NOT NULL,
    PRIMARY KEY (dp_code, sp_code)
);

-- Emergency numbers printed in the footer of a summary without a print template.
ALTER TABLE department ADD COLUMN emergency varchar(50), ADD COLUMN departmentphone varchar(50);
ALTER TABLE hospital ADD COLUMN cpc_dsfootertext text, ADD COLUMN emergency_phno varchar(50);

-- ==== discharge summary templates, units, notes, files ====

-- The section template of each department: one row per section, printed in dtc_printorder.
-- dtc_desc names the section the page knows (DIAGNOSIS, COURSE IN HOSPITAL, DEATH DETAILS, ...),
-- dtc_displaydescrpt is the heading printed. dtc_new 'Y'/'S' marks a section added by the hospital,
-- whose text is the discharge_summary column named in dtc_dbcolumnname (or its new-style note).
-- dtc_mortality 'Y' marks a death section: it belongs only to the template of a death/mortality summary.
CREATE TABLE discharge_template (
    slno              serial PRIMARY KEY,
    dp_code           varchar(20)  NOT NULL,
    dtc_desc          varchar(100) NOT NULL,
    dtc_displaydescrpt varchar(200) NOT NULL,
    dtc_new           char(1)      NOT NULL DEFAULT 'N',
    dtc_dbcolumnname  varchar(60),
    dtc_printorder    integer      NOT NULL,
    dtc_mortality     char(1)      NOT NULL DEFAULT 'N'
);

-- New-style notes (summaries with entrymode 'N'): a summary's text for one template section.
CREATE TABLE discharge_note (
    ds_slno         bigint  NOT NULL,
    dtn_slno        integer NOT NULL,   -- discharge_template.slno
    dsc_description text,
    PRIMARY KEY (ds_slno, dtn_slno)
);

-- Units (teams of doctors) and their doctors; duc_docdesignation: PR professor, AC associate, AS assistant.
CREATE TABLE unit (
    utc_code   varchar(20)  PRIMARY KEY,
    utc_desc   varchar(100) NOT NULL,
    utc_opdays varchar(100)
);

CREATE TABLE unit_doctor (
    utc_code           varchar(20) NOT NULL,
    do_code            varchar(20) NOT NULL,
    duc_head           char(1)     NOT NULL DEFAULT 'N',
    duc_docdesignation varchar(2),
    PRIMARY KEY (utc_code, do_code)
);

-- Doctors outside the hospital who refer patients (discharge_summary.ref_do_code).
CREATE TABLE referring_doctor (
    ref_do_code varchar(20)  PRIMARY KEY,
    docname     varchar(100) NOT NULL
);

-- Files attached to a summary; filetype 'Image' files are printed, stored under the patient's folder.
CREATE TABLE discharge_file (
    fl_slno     serial PRIMARY KEY,
    pt_no       varchar(20)  NOT NULL,
    ds_slno     bigint       NOT NULL,
    filetype    varchar(20)  NOT NULL,
    ftpfilename varchar(200) NOT NULL
);

-- ==== clinical data ====
-- Consultations (encounters) of a patient with a doctor; ip_no is set on an in-patient consultation.
-- The other diagnosis / advice / investigation are free texts written at the consultation.
CREATE TABLE consultation (
    opn_key               bigserial PRIMARY KEY,
    pt_no                 varchar(30) NOT NULL,
    do_code               varchar(20) NOT NULL,
    ip_no                 varchar(30),
    vsd_date              timestamp   NOT NULL,            -- visit date
    ipc_othrdiagnosis     text,
    ipc_othradvice        text,
    ipc_othrinvestigation text
);
CREATE INDEX consultation_pt ON consultation (pt_no, do_code);
-- Diagnoses written at a consultation; icd_type 1 marks a provisional ("?") diagnosis,
-- icd_level orders them (1 primary, 2 secondary, ...).
CREATE TABLE consultation_diagnosis (
    cd_slno   serial PRIMARY KEY,
    opn_key   bigint       NOT NULL REFERENCES consultation,
    icd_level integer      NOT NULL DEFAULT 1,
    icd_type  integer      NOT NULL DEFAULT 0,
    icd_code  varchar(20)  NOT NULL,
    icd_desc  varchar(300) NOT NULL
);
-- Medicines prescribed at a consultation.
CREATE TABLE prescription (
    pr_slno      serial PRIMARY KEY,
    opn_key      bigint       NOT NULL REFERENCES consultation,
    medicinename varchar(200) NOT NULL,
    genericname  varchar(200),
    dosage       varchar(100),
    total_qty    numeric,
    remarks      varchar(300)
);
-- The pre-discharge clinical summary a doctor writes for an admission (cv_slno: the consultation
-- visit or transfer serial it was written at; opn_key: its consultation). The section columns are
-- the ones pre_discharge_template names.
CREATE TABLE clinical_summary (
    cs_slno          serial PRIMARY KEY,
    ip_no            varchar(30) NOT NULL,
    pt_no            varchar(30) NOT NULL,
    do_code          varchar(20) NOT NULL,
    cv_slno          bigint,
    opn_key          bigint,
    chiefcomplaints  text,
    presentillness   text,
    pasthistory      text,
    examination      text,
    investigations   text,
    hospitalcourse   text,
    conditionondisch text
);
-- The sections of the pre-discharge summary in print order: the clinical_summary column printed
-- and its heading.
CREATE TABLE pre_discharge_template (
    slno                   serial PRIMARY KEY,
    dtc_predisdbcoulmnname varchar(60)  NOT NULL UNIQUE,
    dtc_displaydesc        varchar(200) NOT NULL
);
-- Operation notes of an admission; one row per speciality that took part (ot_note_speciality).
CREATE TABLE ot_note (
    otnote_code   serial PRIMARY KEY,
    ip_no         varchar(30)  NOT NULL,
    pt_no         varchar(30)  NOT NULL,
    ot_date       timestamp,
    oprprocedure  varchar(300) NOT NULL,
    oper_findings text,
    desc_proc     text,
    postoper      text
);
CREATE TABLE ot_note_speciality (
    otnote_code integer     NOT NULL REFERENCES ot_note,
    sp_code     varchar(20) NOT NULL REFERENCES speciality,
    PRIMARY KEY (otnote_code, sp_code)
);
-- Lab results of an admission, one row per test parameter; test_name groups a report.
CREATE TABLE lab_result (
    lr_slno         serial PRIMARY KEY,
    ip_no           varchar(30)  NOT NULL,
    pt_no           varchar(30)  NOT NULL,
    sample_no       varchar(30),
    lrd_date        timestamp    NOT NULL,                 -- reported
    test_name       varchar(200) NOT NULL,
    parameter_name  varchar(200) NOT NULL,
    result          varchar(200),
    units           varchar(50),
    normal_range    varchar(100),
    interpretation  text,
    informed_remark text                                   -- whom the result was informed to, and when
);
-- Radiology reports of an admission.
CREATE TABLE radiology_report (
    rr_slno   serial PRIMARY KEY,
    ip_no     varchar(30)  NOT NULL,
    pt_no     varchar(30)  NOT NULL,
    rrd_date  timestamp    NOT NULL,
    exam_name varchar(200) NOT NULL,
    report    text
);
