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
    (5, 'RI-205', '2026-03-30', '0000000204', 505, '000127', '2026-03-29', 'RPC', 'D01', 450.00, 'R', '2026-04-01', NULL, NULL, NULL, '2026-04-30');

-- Procedure requests

-- Surgery requests

-- Pre-approval requests

-- E-claims

-- Look-up lists
