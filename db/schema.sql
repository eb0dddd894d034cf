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

-- Surgery requests

-- Pre-approval requests
-- pre_status: N Pending, S Sent, A Approved, R Rejected, Q Ext. Query Asked, D Ext. Query Replied,
-- I Int. Query Asked, E Int. Query Replied, W Ext. Query Submitted. pre_queryaskto: I Insurance,
-- D Doctor, N Nurse.
CREATE TABLE preapproval_request (
    pre_slno       integer PRIMARY KEY,
    pt_no          text NOT NULL REFERENCES patient,
    tpa_code       text REFERENCES tpa,
    inc_code       text REFERENCES insurance_company,
    po_code        text REFERENCES policy,
    pre_policyno   text NOT NULL,
    do_code        text REFERENCES doctor,
    pre_bedno      text,
    pre_days       integer,
    pre_reqdate    date NOT NULL,
    pre_reqamt     numeric(12,2) NOT NULL,
    pre_status     char(1) NOT NULL,
    pre_queryaskto char(1),
    pre_apprdate   date,
    pre_apprcode   text,
    pre_appramt    numeric(12,2),
    pre_remarks    text
);

-- The extension of a request, at most one.
CREATE TABLE preapproval_extension (
    pre_slno     integer PRIMARY KEY REFERENCES preapproval_request,
    pex_days     integer,
    pex_reqdate  date NOT NULL,
    pex_reqamt   numeric(12,2) NOT NULL,
    pex_apprdate date,
    pex_apprcode text,
    pex_appramt  numeric(12,2)
);

-- E-claims

-- Look-up lists
