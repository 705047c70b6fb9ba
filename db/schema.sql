-- IP Diagnosis: the tables the business layer (src/Core) reads and writes.
CREATE TABLE doctors (
    do_code                   text PRIMARY KEY,
    do_name                   text NOT NULL,
    show_all_diagnosis        boolean NOT NULL DEFAULT true,
    hide_diagnosis_message    boolean NOT NULL DEFAULT false,
    hide_prescription_columns boolean NOT NULL DEFAULT false,
    display_prev_oth_diag     char(1) NOT NULL DEFAULT 'N'
);

-- Menu rights of a user per hospital and module; cmenu_type 'S' marks special rights.
CREATE TABLE user_menu (
    ho_code        text NOT NULL,
    user_code      text NOT NULL,
    cmodule        text NOT NULL,
    cmenu_type     char(1) NOT NULL DEFAULT 'S',
    cmenu_uniqueid text NOT NULL,
    PRIMARY KEY (ho_code, user_code, cmodule, cmenu_uniqueid)
);

CREATE TABLE icd_master (
    icd_code    text PRIMARY KEY,
    icd_version text NOT NULL,
    icd_desc    text NOT NULL,
    dgcat_code  text NOT NULL
);

CREATE TABLE doctor_favourite_icd (
    do_code  text NOT NULL REFERENCES doctors,
    icd_code text NOT NULL REFERENCES icd_master,
    PRIMARY KEY (do_code, icd_code)
);

CREATE TABLE ip_admission (
    ip_no          text PRIMARY KEY,
    pt_no          text NOT NULL,
    admit_date     date NOT NULL,
    discharge_date date,
    insurer_code   text
);

CREATE TABLE insurer_excluded_icd (
    insurer_code text NOT NULL,
    icd_code     text NOT NULL REFERENCES icd_master,
    PRIMARY KEY (insurer_code, icd_code)
);

-- A consultation: mode 'IP' (visit_no is the IP number) or 'OP' (visit_no is the OP visit).
CREATE TABLE consultation (
    opn_key         bigserial PRIMARY KEY,
    mode            char(2) NOT NULL,
    pt_no           text NOT NULL,
    visit_no        text NOT NULL,
    do_code         text NOT NULL REFERENCES doctors,
    vsd_date        date NOT NULL,
    cv_slno         text NOT NULL DEFAULT '',
    tr_slno         text NOT NULL DEFAULT '',
    other_diagnosis text,
    user_code       text
);

-- The ICD rows of a consultation: level 1 Principal / 2 Secondary, type 1 Provisional / 2 Final.
CREATE TABLE consultation_icd (
    opn_key     bigint NOT NULL REFERENCES consultation ON DELETE CASCADE,
    icd_code    text NOT NULL REFERENCES icd_master,
    icd_version text NOT NULL,
    icd_level   integer NOT NULL,
    icd_type    integer NOT NULL,
    dgcat_code  text,
    user_code   text,
    PRIMARY KEY (opn_key, icd_code)
);
