-- Schema of the EMR tables that the discharge summary page reads (PostgreSQL 15).
-- Loaded by start.sh into a new database; no sample rows.

-- ==== Data layer I: hospital, doctors, settings, rights, portal, billing, patients, admissions ====

-- ==== end of Data layer I ====

-- ==== Data layer II: discharge summaries ====

-- ==== end of Data layer II ====

-- ==== Data layer II b: discharge summary templates, units, notes, files ====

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

-- ==== end of Data layer II b ====

-- ==== Data layer III: clinical data ====

-- ==== end of Data layer III ====
