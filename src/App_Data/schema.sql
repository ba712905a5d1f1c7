-- Schema of the EMR tables that the discharge summary page reads (PostgreSQL 15).
-- Loaded by start.sh into a new database; no sample rows.

-- ==== Data layer I: hospital, doctors, settings, rights, portal, billing, patients, admissions ====

-- ==== end of Data layer I ====

-- ==== Data layer II: discharge summaries ====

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

-- ==== end of Data layer II ====

-- ==== Data layer II b: discharge summary templates, units, notes, files ====

-- ==== end of Data layer II b ====

-- ==== Data layer III: clinical data ====

-- ==== end of Data layer III ====
