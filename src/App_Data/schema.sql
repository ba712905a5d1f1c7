-- Schema of the EMR tables that the discharge summary page reads (PostgreSQL 15).
-- Loaded by start.sh into a new database; no sample rows.

-- ==== Data layer I: hospital, doctors, settings, rights, portal, billing, patients, admissions ====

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

-- ==== end of Data layer I ====

-- ==== Data layer II: discharge summaries ====

-- ==== end of Data layer II ====

-- ==== Data layer II b: discharge summary templates, units, notes, files ====

-- ==== end of Data layer II b ====

-- ==== Data layer III: clinical data ====

-- ==== end of Data layer III ====
