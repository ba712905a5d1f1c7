-- Schema of the EMR tables that the discharge summary page reads (PostgreSQL 15).
-- Loaded by start.sh into a new database; no sample rows.

-- ==== Data layer I: hospital, doctors, settings, rights, portal, billing, patients, admissions ====

-- ==== end of Data layer I ====

-- ==== Data layer II: discharge summaries ====

-- ==== end of Data layer II ====

-- ==== Data layer II b: discharge summary templates, units, notes, files ====

-- ==== end of Data layer II b ====

-- ==== Data layer III: clinical data ====

-- ==== end of Data layer III ====
