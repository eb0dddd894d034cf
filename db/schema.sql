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
-- One surgery insurance request: ins_status P pending, S sent, A approved, R rejected, Q/D
-- external query asked/replied, I/E internal query asked/replied, W external query submitted.
CREATE TABLE surgery_request (
    tb_slno        text PRIMARY KEY,
    pt_no          text NOT NULL REFERENCES patient,
    src_desc       text,
    tpa_code       text REFERENCES tpa,
    inc_code       text REFERENCES insurance_company,
    do_code        text REFERENCES doctor,
    nsc_desc       text,
    tbd_date       date NOT NULL,
    bkd_date       date,
    ins_status     char(1) NOT NULL,
    reqtype        char(1),
    iqc_queryaskto char(1),
    sfilepath      text,
    apprfilepath   text
);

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
-- Claim files uploaded to the payers' portal: ecf_status 1 for a re-submitted file, other values
-- for the rest. A file belongs to the day it was last uploaded (its re-submission date, else its
-- submission date).
CREATE TABLE ec_file (
    ecf_slno      serial PRIMARY KEY,
    ecf_filename  text,
    ecf_remno     text,
    ecf_status    integer NOT NULL,
    ecf_subdate   date NOT NULL,
    ecf_resubdate date,
    ecf_netamt    numeric(12,2) NOT NULL,
    ecf_paidamt   numeric(12,2) NOT NULL,
    ecf_rejamt    numeric(12,2) NOT NULL,
    ecf_reccount  integer
);

-- Bills held back: ehb_stage 'S' from submission, 'R' from re-submission.
CREATE TABLE ec_held_bill (
    ehb_invno    text PRIMARY KEY,
    ehb_stage    char(1) NOT NULL,
    pt_no        text REFERENCES patient,
    ehb_invdate  date NOT NULL,
    ehb_amt      numeric(12,2) NOT NULL,
    inc_code     text NOT NULL REFERENCES insurance_company,
    tpa_code     text REFERENCES tpa,
    ehb_subgroup text
);

-- Claim submissions, each to one payer (tpa) for one insurance company.
CREATE TABLE ec_submission (
    ecs_subno     text PRIMARY KEY,
    tpa_code      text NOT NULL REFERENCES tpa,
    inc_code      text NOT NULL REFERENCES insurance_company,
    ecs_dhpono    text,
    ecs_billcount integer,
    ecs_subamt    numeric(12,2) NOT NULL,
    ecs_sdate     date NOT NULL
);

-- Look-up lists
CREATE TABLE relation (
    re_code  text PRIMARY KEY,
    rec_desc text NOT NULL
);

-- Reasons for rejecting a bill in settlement.
CREATE TABLE rejection_category (
    rjc_code text PRIMARY KEY,
    rjc_desc text NOT NULL
);

CREATE TABLE discount_authority (
    da_code  text PRIMARY KEY,
    dac_desc text NOT NULL
);

CREATE TABLE discount_category (
    dc_code  text PRIMARY KEY,
    dcc_desc text NOT NULL
);

CREATE TABLE scheme (
    schemecode text PRIMARY KEY,
    schemename text NOT NULL
);

-- Insurance organisations.
CREATE TABLE organisation (
    organisationcode text PRIMARY KEY,
    organisation     text NOT NULL
);
