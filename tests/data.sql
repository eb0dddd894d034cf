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
    ('SR410', '0000000402', 'SINUS SURGERY', 'T02', 'I03', 'D02', 'WARD A', current_date - 10, current_date - 12, 'P', NULL, NULL, NULL, NULL);

-- Pre-approval requests

-- E-claims

-- Look-up lists
