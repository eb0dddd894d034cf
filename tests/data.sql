-- The rows that the tests read, loaded after db/schema.sql.

INSERT INTO patient VALUES
    ('0000000101', 'Mr.', 'Arun Kumar', 'M', '1980-03-05', 'GE', 'p101.jpg'),
    ('0000000102', 'Mrs.', 'Beena Thomas', 'F', '1975-11-20', 'VI', NULL),
    ('0000000103', 'Master', 'Chris <b>Jacob</b>', 'M', '2015-01-10', 'VV', 'p103.jpg');

INSERT INTO tpa VALUES
    ('T01', 'MEDI ASSIST', 'T', 'Medi Assist Payer'),
    ('T02', 'VIDAL HEALTH', 'T', 'Vidal Payer'),
    ('C01', 'MEDI & CORP', 'C', 'Medi Corp Payer'),
    ('T03', 'MDI', 'T', 'Mdi Payer');

INSERT INTO insurance_company VALUES
    ('I01', 'STAR HEALTH', 'T01'),
    ('I02', 'UNITED INDIA', 'T01'),
    ('I03', 'NEW INDIA', 'T02'),
    ('I04', 'LIC', 'T03');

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

INSERT INTO patient VALUES
    ('0000000201', 'Mrs.', 'Deepa Raman', 'F', '1982-06-14', 'GE', NULL),
    ('0000000202', 'Mr.', 'Elias Mathew', 'M', '1969-09-02', 'GE', NULL),
    ('0000000203', 'Mrs.', 'Fathima Beevi', 'F', '1990-12-25', 'VI', NULL),
    ('0000000204', 'Mr.', 'Gopal Iyer', 'M', '1958-04-30', 'GE', NULL);

-- ric_slno, ri_no, rid_date, pt_no, billslno, billno, billdate, bltype, do_code, credit,
-- reimb_status, received, checked, acknowledged, returned, due
INSERT INTO reimbursement VALUES
    (1, 'RI-201', '2026-03-01', '0000000201', 501, '000123', '2026-02-27', 'OPC', 'D01', 1500.50, 'R', '2026-03-02', NULL, NULL, NULL, '2026-03-30'),
    (2, 'RI-202', '2026-03-04', '0000000202', 502, '000124', '2026-03-03', 'IPC', 'D02', 25000.00, 'C', '2026-03-05', '2026-03-10', NULL, NULL, '2026-04-04'),
    (3, 'RI-203', '2026-03-08', '0000000203', 503, '000125', '2026-03-07', 'BIL', NULL, 800.00, 'A', '2026-03-10', '2026-03-12', '2026-03-15', NULL, '2026-04-09'),
    (4, 'RI-204', '2026-03-18', '0000000201', 504, '000126', '2026-03-17', 'PBL', 'D03', 320.00, 'Y', '2026-03-20', '2026-03-21', '2026-03-22', '2026-03-25', '2026-04-19'),
    (5, 'RI-205', '2026-03-30', '0000000204', 505, '000127', '2026-03-29', 'RPC', 'D01', 450.00, 'R', '2026-04-01', NULL, NULL, NULL, '2026-04-30'),
    -- Received today, for an unreadable date's fallback to today.
    (6, 'RI-206', CURRENT_DATE, '0000000204', 506, '000128', CURRENT_DATE, 'OPC', 'D01', 100.00, 'R', CURRENT_DATE, NULL, NULL, NULL, NULL),
    -- Received within the 30 days of inc_periodrange before today, and before them.
    (7, 'RI-207', CURRENT_DATE - 6, '0000000202', 507, '000129', CURRENT_DATE - 6, 'OPC', 'D01', 200.00, 'R', CURRENT_DATE - 5, NULL, NULL, NULL, NULL),
    (8, 'RI-208', CURRENT_DATE - 41, '0000000202', 508, '000130', CURRENT_DATE - 41, 'OPC', 'D01', 300.00, 'R', CURRENT_DATE - 40, NULL, NULL, NULL, NULL);

-- Procedure requests
INSERT INTO patient VALUES
    ('0000000301', 'Mr.', 'Ravi Shankar', 'M', '1984-03-05', 'VI', 'p301.jpg'),
    ('0000000302', 'Mrs.', 'Lata Menon', 'F', '1990-06-15', 'GE', NULL),
    ('0000000303', 'Ms', 'Nisha Paul', 'F', '2000-01-01', NULL, NULL),
    ('0000000304', 'Mrs.', 'Mary Jose', 'F', '1975-12-25', 'GE', NULL);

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
    ('PR311', '0000000301', 'P-311', 'T01', 'I01', 'D01', 'op', '2024-04-01', NULL, NULL, 'N', NULL, 0, NULL),
    ('PR312', '0000000304', 'P-312', 'T01', 'I01', 'D01', 'op', '2025-03-18', '2025-03-18', NULL, 'Y', NULL, 0, NULL),
    ('PR313', '0000000302', 'P-313', 'T02', 'I03', 'D02', 'op', current_date - 10, NULL, NULL, 'N', NULL, 0, NULL);

INSERT INTO procedure_line (inc_slno, pdc_desc, prn_qty, scn_oprate, scn_discountper, scn_netamount, ins_mark, ins_appdate, approvalcode, ins_expdate, procremarks) VALUES
    ('PR301', 'ECG', 1, 300, 0, 300, 'N', NULL, NULL, NULL, NULL),
    ('PR302', 'MRI Knee', 1, 8000, 0, 8000, 'N', NULL, NULL, NULL, NULL),
    ('PR303', 'X-Ray', 2, 450, 0, 900, 'N', NULL, NULL, NULL, NULL),
    ('PR304', 'Angioplasty', 1, 1500.50, 10, 1350.45, 'Y', '2024-03-06', 'AC304', '2024-04-06', 'approved in full'),
    ('PR304', 'Stent', 1, 900, 0, 900, 'Y', '2024-03-06', 'AC304', '2024-04-06', NULL),
    ('PR305', 'Arthroscopy', 1, 5000, 0, 5000, 'Y', '2024-03-07', 'AC305', NULL, NULL),
    ('PR305', 'Physiotherapy', 5, 400, 0, 2000, 'N', NULL, NULL, NULL, NULL),
    ('PR305', 'Dressing', 1, 100, 0, 100, 'X', NULL, NULL, NULL, NULL),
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
INSERT INTO patient VALUES
    ('0000000401', 'Mr.', 'Ravi Shankar', 'M', '1980-03-05', 'VI', 'p401.jpg'),
    ('0000000402', 'Mrs', 'Latha Nair', 'F', '1990-06-20', NULL, NULL),
    ('0000000403', 'Baby', 'Anu Varghese', 'F', NULL, 'VV', NULL);

INSERT INTO surgery_request VALUES
    ('SR401', '0000000401', 'APPENDECTOMY', 'T01', 'I01', 'D01', 'WARD A', '2025-03-05', '2025-03-01', 'P', 'S', NULL, 'claim401.pdf', NULL),
    ('SR402', '0000000402', 'LAPAROSCOPIC CHOLECYSTECTOMY', 'T02', 'I03', 'D02', 'ICU', '2025-03-10', '2025-03-02', 'I', NULL, 'D', NULL, NULL),
    ('SR403', '0000000403', 'KNEE REPLACEMENT', 'T01', 'I02', 'D01', NULL, '2025-03-31', NULL, 'E', NULL, 'N', NULL, NULL),
    ('SR404', '0000000401', 'HERNIA REPAIR', 'T01', 'I01', 'D02', 'WARD B', '2025-03-01', '2025-02-20', 'S', NULL, NULL, 'claim404.pdf', NULL),
    ('SR405', '0000000402', 'CATARACT SURGERY', 'T02', 'I03', 'D03', 'WARD A', '2025-03-15', '2025-03-03', 'A', NULL, NULL, NULL, 'appr405.pdf'),
    ('SR406', '0000000403', 'TONSILLECTOMY', 'T01', 'I02', 'D02', 'WARD B', '2025-03-20', '2025-03-04', 'W', NULL, NULL, NULL, NULL),
    ('SR407', '0000000401', 'SPINAL FUSION', 'T01', 'I01', 'D01', 'ICU', '2025-03-25', '2025-03-05', 'R', NULL, NULL, NULL, NULL),
    ('SR408', '0000000401', 'BYPASS SURGERY', 'T01', 'I01', 'D01', 'ICU', '2025-04-01', '2025-03-06', 'P', NULL, NULL, NULL, NULL),
    ('SR409', '0000000402', 'HIP REPLACEMENT', 'T02', 'I03', 'D02', 'ICU', '2025-02-28', '2025-02-01', 'A', NULL, NULL, NULL, NULL),
    ('SR410', '0000000402', 'SINUS SURGERY', 'T02', 'I03', 'D02', 'WARD A', current_date - 10, current_date - 12, 'P', NULL, NULL, NULL, NULL),
    ('SR411', '0000000403', 'GRAFT', 'T03', 'I04', 'D01', 'ICU', '2025-05-10', '2025-05-01', 'P', NULL, NULL, NULL, NULL);

-- Pre-approval requests
INSERT INTO patient VALUES
    ('0000000501', 'Mr.', 'Deepak Rao', 'M', '1970-06-15', 'VI', 'p501.jpg'),
    ('0000000502', 'Mrs', 'Fathima Beevi', 'F', '1985-02-01', NULL, NULL),
    ('0000000503', 'Ms.', 'Gita Pillai', 'F', '1990-09-09', 'GE', NULL),
    ('0000000504', 'Mr.', 'Hari Das', 'M', '1962-12-24', 'GE', NULL);

INSERT INTO preapproval_request VALUES
    (1, '0000000501', 'T01', 'I01', 'P01', 'card501', 'D01', 'B-12', 3, '2025-03-03', 25000, 'N', NULL, NULL, NULL, NULL, 'awaiting reports'),
    (2, '0000000502', 'T02', 'I03', 'P03', 'card502', 'D02', 'B-14', 2, '2025-03-05', 18000, 'A', NULL, '2025-03-06', 'APR77', 15000, NULL),
    (3, '0000000503', 'T01', 'I02', NULL, 'card503', 'D03', NULL, 1, '2025-03-10', 9000, 'I', 'D', NULL, NULL, NULL, NULL),
    (4, '0000000501', 'T01', 'I01', 'P02', 'card501', 'D01', 'B-12', 4, '2025-03-12', 30000, 'S', NULL, NULL, NULL, NULL, NULL),
    (5, '0000000502', 'T02', 'I03', 'P03', 'card502', NULL, 'B-20', 2, '2025-03-15', 12000, 'W', NULL, NULL, NULL, NULL, NULL),
    (6, '0000000503', 'T01', 'I02', NULL, 'card503', 'D03', NULL, 1, '2025-03-18', 7000, 'E', 'I', NULL, NULL, NULL, NULL),
    (7, '0000000504', 'T02', 'I03', 'P03', 'card504', 'D02', 'B-30', 5, '2025-06-01', 40000, 'N', NULL, NULL, NULL, NULL, NULL),
    (8, '0000000504', 'T03', NULL, NULL, 'card504', 'D02', NULL, 1, '2025-05-10', 5000, 'S', NULL, NULL, NULL, NULL, NULL);

INSERT INTO preapproval_extension VALUES
    (2, 2, '2025-03-08', 5000, '2025-03-09', 'EXT9', 4000);

INSERT INTO ins_document (idc_reqslno, idc_doctype, idc_filepath) VALUES
    ('1', 'Preapproval', 'a501.pdf');

-- E-claims
INSERT INTO patient VALUES
    ('0000000601', 'Mr.', 'Faisal Rahman', 'M', '1979-06-14', 'GE', NULL),
    ('0000000602', 'Mrs.', 'Gita Menon', 'F', '1985-09-02', 'GE', NULL);

-- Files: the range 01/03/2024-31/03/2024 holds 1, 2, 3 and 6 (3 and 6 by their re-submission
-- dates); 4 is a day before it, 5 is re-submitted a day after it though first submitted inside it.
INSERT INTO ec_file (ecf_filename, ecf_remno, ecf_status, ecf_subdate, ecf_resubdate, ecf_netamt, ecf_paidamt, ecf_rejamt, ecf_reccount) VALUES
    ('claims_0301.xml', 'R-101', 0, '2024-03-01', NULL, 5000, 4000, 1000, 12),
    ('claims_0331.xml', NULL, 2, '2024-03-31', NULL, 2500, 0, 0, 5),
    ('resub_0315.xml', 'R-103', 1, '2024-02-10', '2024-03-15', 1200, 0, 1200, 3),
    ('claims_0229.xml', 'R-104', 0, '2024-02-29', NULL, 700, 700, 0, 2),
    ('resub_0401.xml', 'R-105', 1, '2024-03-05', '2024-04-01', 900, 0, 900, 1),
    ('R&D_0320.xml', 'R-106', 1, '2024-03-01', '2024-03-20', 600, 0, 600, 2);

INSERT INTO ec_held_bill VALUES
    ('INV601', 'S', '0000000601', '2024-03-01', 1500, 'I01', 'T01', 'GOLD'),
    ('INV602', 'S', '0000000602', '2024-03-31', 820.50, 'I02', 'T01', 'SILVER'),
    ('INV603', 'S', '0000000601', '2024-03-15', 300, 'I03', 'T02', 'BASIC'),
    ('INV604', 'S', '0000000602', '2024-02-29', 100, 'I01', 'T01', 'GOLD'),
    ('INV605', 'S', '0000000601', '2024-04-01', 200, 'I01', 'T01', 'GOLD'),
    ('INV611', 'R', '0000000601', '2024-03-10', 2000, 'I03', 'T02', 'GOLD'),
    ('INV612', 'R', '0000000602', '2024-03-20', 450, 'I01', NULL, 'VIP & STAFF');

INSERT INTO ec_submission VALUES
    ('SUB601', 'T01', 'I01', 'DHPO-1', 4, 5200, '2024-03-01'),
    ('SUB602', 'C01', 'I03', 'DHPO-2', 2, 1300, '2024-03-31'),
    ('SUB603', 'T02', 'I03', 'DHPO-3', 1, 400, '2024-04-01');

-- Look-up lists
INSERT INTO patient VALUES
    ('0000000701', 'Mr.', 'Dev Raj', 'M', NULL, 'GE', NULL),
    ('0000000702', 'Ms.', 'Esha Pillai', 'F', '1990-03-05', 'GE', NULL);

INSERT INTO tpa VALUES
    ('T71', 'O''NEIL CARE', 'T', 'ONeil Payer'),
    ('T72', '100% CARE', 'T', 'Full Payer'),
    ('T73', '1000 CARE', 'T', 'Thousand Payer'),
    ('T74', 'R&R <CARE>', 'T', 'RR Payer');

INSERT INTO insurance_company VALUES
    ('I71', 'ST JOHN''S MUTUAL', 'T01');

INSERT INTO relation VALUES
    ('R1', 'Father'), ('R2', 'Mother'), ('R3', 'Spouse');

INSERT INTO rejection_category VALUES
    ('NOAUTH', 'No authorisation'), ('NODOC', 'Documents missing'), ('EXCL', 'Policy exclusion');

INSERT INTO discount_authority VALUES
    ('DA1', 'Medical Director'), ('DA2', 'Finance Manager');

INSERT INTO discount_category VALUES
    ('DC1', 'Staff'), ('DC2', 'Senior Citizen');

INSERT INTO scheme VALUES
    ('SC1', 'Chief Minister Scheme'), ('SC2', 'A_B Cover'), ('SC3', 'AXB Cover');

INSERT INTO organisation VALUES
    ('OR1', 'Government of Kerala'), ('OR2', 'Indian Railways');
