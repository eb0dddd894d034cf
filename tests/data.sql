-- The rows that the tests read, loaded after db/schema.sql.

INSERT INTO patient VALUES
    ('0000000101', 'Mr.', 'Arun Kumar', 'M', '1980-03-05', 'GE', 'p101.jpg'),
    ('0000000102', 'Mrs.', 'Beena Thomas', 'F', '1975-11-20', 'VI', NULL),
    ('0000000103', 'Master', 'Chris <b>Jacob</b>', 'M', '2015-01-10', 'VV', 'p103.jpg');

INSERT INTO tpa VALUES
    ('T01', 'MEDI ASSIST', 'T', 'Medi Assist Payer'),
    ('T02', 'VIDAL HEALTH', 'T', 'Vidal Payer'),
    ('C01', 'MEDI CORP', 'C', 'Medi Corp Payer');

INSERT INTO insurance_company VALUES
    ('I01', 'STAR HEALTH', 'T01'),
    ('I02', 'UNITED INDIA', 'T01'),
    ('I03', 'NEW INDIA', 'T02');

INSERT INTO policy VALUES
    ('P01', 'Family Floater', 'I01', 'T01'),
    ('P02', 'Senior Citizen', 'I01', 'T01'),
    ('P03', 'Group Cover', 'I03', 'T02');

INSERT INTO speciality VALUES
    ('S01', 'Cardiology'),
    ('S02', 'Orthopaedics');

INSERT INTO doctor VALUES
    ('D01', 'Dr Anand Menon', 'S01', 'H1'),
    ('D02', 'Dr Meera Nair', 'S02', 'H1'),
    ('D03', 'Dr Anil Joseph', 'S01', 'H2');

-- Reimbursements

-- Procedure requests
INSERT INTO patient VALUES
    ('0000000301', 'Mr.', 'Ravi Shankar', 'M', '1984-03-05', 'VI', 'p301.jpg'),
    ('0000000302', 'Mrs.', 'Lata Menon', 'F', '1990-06-15', 'GE', NULL),
    ('0000000303', 'Ms', 'Nisha Paul', 'F', '2000-01-01', NULL, NULL);

INSERT INTO procedure_request VALUES
    ('PR301', '0000000301', 'P-301', 'T01', 'I01', 'D01', 'op', '2024-03-01', NULL, 'H', 'N', NULL, 0, NULL),
    ('PR302', '0000000302', 'P-302', 'T02', 'I03', 'D02', 'ip', '2024-03-02', NULL, 'L', 'I', 'D', 1, NULL),
    ('PR303', '0000000303', 'P-303', 'T01', 'I02', 'D01', 'op', '2024-03-03', NULL, NULL, 'E', 'N', NULL, NULL),
    ('PR304', '0000000301', 'P-304', 'T01', 'I01', 'D01', 'op', '2024-03-04', '2024-03-05', 'H', 'S', NULL, 0, 'claim304.pdf'),
    ('PR305', '0000000302', 'P-305', 'T02', 'I03', 'D02', 'ip', '2024-03-05', '2024-03-06', 'L', 'S', NULL, 0, NULL),
    ('PR306', '0000000303', 'P-306', 'T01', 'I02', 'D01', 'op', '2024-03-06', '2024-03-07', NULL, 'S', NULL, 0, NULL),
    ('PR307', '0000000301', 'P-307', 'T01', 'I01', 'D02', 'op', '2024-03-07', '2024-03-08', NULL, 'S', NULL, 0, NULL),
    ('PR308', '0000000302', 'P-308', 'T02', 'I03', 'D02', 'ip', '2024-03-08', '2024-03-09', NULL, 'S', NULL, 0, NULL),
    ('PR309', '0000000301', 'P-309', 'T01', 'I01', 'D03', 'ip', '2024-03-31', '2024-03-10', 'H', 'Y', NULL, 0, NULL),
    ('PR310', '0000000303', 'P-310', 'T02', 'I03', 'D01', 'op', '2024-03-12', '2024-03-13', NULL, 'Q', 'I', 0, NULL),
    ('PR311', '0000000301', 'P-311', 'T01', 'I01', 'D01', 'op', '2024-04-01', NULL, NULL, 'N', NULL, 0, NULL);

INSERT INTO procedure_line (inc_slno, pdc_desc, prn_qty, scn_oprate, scn_discountper, scn_netamount, ins_mark, ins_appdate, approvalcode, ins_expdate, procremarks) VALUES
    ('PR301', 'ECG', 1, 300, 0, 300, 'N', NULL, NULL, NULL, NULL),
    ('PR302', 'MRI Knee', 1, 8000, 0, 8000, 'N', NULL, NULL, NULL, NULL),
    ('PR303', 'X-Ray', 2, 450, 0, 900, 'N', NULL, NULL, NULL, NULL),
    ('PR304', 'Angioplasty', 1, 1500.50, 10, 1350.45, 'Y', '2024-03-06', 'AC304', '2024-04-06', 'approved in full'),
    ('PR304', 'Stent', 1, 900, 0, 900, 'Y', '2024-03-06', 'AC304', '2024-04-06', NULL),
    ('PR305', 'Arthroscopy', 1, 5000, 0, 5000, 'Y', '2024-03-07', 'AC305', NULL, NULL),
    ('PR305', 'Physiotherapy', 5, 400, 0, 2000, 'N', NULL, NULL, NULL, NULL),
    ('PR306', 'Endoscopy', 1, 3000, 0, 3000, 'N', NULL, NULL, NULL, NULL),
    ('PR306', 'Biopsy', 1, 2500, 0, 2500, 'R', '2024-03-08', NULL, NULL, 'not covered'),
    ('PR307', 'Echo', 1, 1200, 0, 1200, 'Y', '2024-03-09', 'AC307', NULL, NULL),
    ('PR307', 'Holter', 1, 1800, 0, 1800, 'R', '2024-03-09', NULL, NULL, NULL),
    ('PR307', 'Lipid Profile', 1, 600, 0, 600, 'X', NULL, NULL, NULL, NULL),
    ('PR308', 'CT Scan', 1, 6000, 0, 6000, 'N', NULL, NULL, NULL, NULL),
    ('PR309', 'Cataract Surgery', 1, 20000, 5, 19000, 'Y', '2024-03-31', 'AC309', NULL, NULL),
    ('PR310', 'Dialysis', 3, 2000, 0, 6000, 'N', NULL, NULL, NULL, NULL),
    ('PR311', 'ECG', 1, 300, 0, 300, 'N', NULL, NULL, NULL, NULL);

INSERT INTO ins_document (idc_reqslno, idc_doctype, idc_filepath) VALUES ('PR304', '', 'appr304.pdf');

-- Surgery requests

-- Pre-approval requests

-- E-claims

-- Look-up lists
