-- Tables read by InPatientBLL. Loaded by start.sh; safe to load again.
CREATE TABLE IF NOT EXISTS patient (
    pt_no        varchar(20) PRIMARY KEY,
    patient_name varchar(100),
    sex          char(1),
    birth_date   date
);

CREATE TABLE IF NOT EXISTS ip_admission (
    ip_no       varchar(20) PRIMARY KEY,
    pt_no       varchar(20) NOT NULL REFERENCES patient (pt_no),
    admit_date  timestamp NOT NULL,
    bed_no      varchar(20),
    doctor_name varchar(100)
);

CREATE TABLE IF NOT EXISTS admission_notes (
    ip_no           varchar(20) PRIMARY KEY REFERENCES ip_admission (ip_no),
    complaints      text,
    followup        text,
    history         text,
    opn_respiration varchar(10),
    opn_pulse       varchar(10),
    opn_sbp         varchar(10),
    opn_dbp         varchar(10),
    opn_temprature  varchar(10),
    opn_weight      varchar(10),
    general_exam    text,
    local_exam      text,
    diagnosis       text,
    adm_isolation   text,
    adm_vitalsign   text,
    adm_diet        text,
    adm_activity    text,
    plan_treatment  text,
    adm_cost        numeric(12, 2)
);
