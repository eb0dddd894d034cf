-- The insurance desk's tables (PostgreSQL). Each section serves one group of actions.

-- The hospital's one settings row.
CREATE TABLE hospital (
    hoc_web_imagepath text NOT NULL,
    hoc_decimalformat text NOT NULL,
    inc_periodrange   integer NOT NULL
);
INSERT INTO hospital VALUES ('http://localhost/images', '0.00', 30);

CREATE TABLE menu (
    cuniq_id    text PRIMARY KEY,
    nsubmenu_id integer,
    cmodule     text,
    nmain_menu  integer,
    cmenu_url   text
);
INSERT INTO menu VALUES ('PATIENT_SEARCH', 12, 'OP', 3, 'Patient/PatientSearch.aspx?Mode=V');

-- Patients: pt_no is ten zero-padded digits.
CREATE TABLE patient (
    pt_no        text PRIMARY KEY,
    sal_desc     text,
    ptc_ptname   text NOT NULL,
    ptc_sex      char(1) NOT NULL,
    ptd_dob      date,
    ptype        text,
    patientphoto text
);

-- Payers: tpa_type 'T' is a TPA, other letters are other payers.
CREATE TABLE tpa (
    tpa_code text PRIMARY KEY,
    tpa_name text NOT NULL,
    tpa_type char(1) NOT NULL,
    payer    text
);

CREATE TABLE insurance_company (
    inc_code text PRIMARY KEY,
    inc_desc text NOT NULL,
    tpa_code text REFERENCES tpa
);

CREATE TABLE policy (
    po_code  text PRIMARY KEY,
    poc_name text NOT NULL,
    inc_code text REFERENCES insurance_company,
    tpa_code text REFERENCES tpa
);

CREATE TABLE speciality (
    sp_code text PRIMARY KEY,
    sp_desc text NOT NULL
);

CREATE TABLE doctor (
    do_code  text PRIMARY KEY,
    doc_name text NOT NULL,
    sp_code  text REFERENCES speciality,
    ho_code  text
);

-- Files attached to a request: idc_doctype '' for a procedure request, 'Preapproval' for a
-- pre-approval request.
CREATE TABLE ins_document (
    idc_slno     serial PRIMARY KEY,
    idc_reqslno  text NOT NULL,
    idc_doctype  text NOT NULL,
    idc_filepath text NOT NULL
);

-- Reimbursements

-- Procedure requests
-- One procedure (pre-authorisation) request. inc_close: N pending, S sent, Y completed,
-- R rejected, Q/D external query asked/replied, I/E internal query asked/replied, W external
-- query submitted. Its approved files are the ins_document rows with idc_doctype ''.
CREATE TABLE procedure_request (
    inc_slno       text PRIMARY KEY,
    pt_no          text NOT NULL REFERENCES patient,
    ins_policyno   text,
    tpa_code       text REFERENCES tpa,
    inc_code       text REFERENCES insurance_company,
    do_code        text REFERENCES doctor,
    ipop           text,
    ins_date       date NOT NULL,
    ins_senddate   date,
    ins_priority   char(1),
    inc_close      char(1) NOT NULL,
    iqc_queryaskto char(1),
    inn_resubcount integer,
    sfilepath      text
);

-- The procedures of a request. ins_mark: Y approved, N pending, R rejected, X not required.
CREATE TABLE procedure_line (
    prl_slno        serial PRIMARY KEY,
    inc_slno        text NOT NULL REFERENCES procedure_request,
    pdc_desc        text NOT NULL,
    prn_qty         integer NOT NULL,
    scn_oprate      numeric(12,2) NOT NULL,
    scn_discountper numeric(12,2) NOT NULL,
    scn_netamount   numeric(12,2) NOT NULL,
    ins_mark        char(1) NOT NULL,
    ins_appdate     date,
    approvalcode    text,
    ins_expdate     date,
    procremarks     text
);

-- Surgery requests

-- Pre-approval requests

-- E-claims

-- Look-up lists
