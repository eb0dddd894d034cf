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

-- One reimbursement request for one bill. reimb_status: R requested, C processed (checked),
-- A acknowledged, Y not listed. billno is stored zero-padded to six characters. The dates of
-- the later steps stay null until the step is taken.
CREATE TABLE reimbursement (
    ric_slno       integer PRIMARY KEY,
    ri_no          text NOT NULL,
    rid_date       date NOT NULL,
    pt_no          text NOT NULL REFERENCES patient,
    billslno       integer NOT NULL,
    billno         text NOT NULL,
    billdate       date NOT NULL,
    bltype         text NOT NULL,
    do_code        text REFERENCES doctor,
    credit         numeric(12,2) NOT NULL,
    reimb_status   char(1) NOT NULL,
    rid_recvddate  date NOT NULL,
    rid_checkdate  date,
    rid_ackdate    date,
    rid_returndate date,
    rid_duedate    date
);

-- Procedure requests

-- Surgery requests

-- Pre-approval requests

-- E-claims

-- Look-up lists
