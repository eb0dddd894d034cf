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
    (7, '0000000504', 'T02', 'I03', 'P03', 'card504', 'D02', 'B-30', 5, '2025-06-01', 40000, 'N', NULL, NULL, NULL, NULL, NULL);

INSERT INTO preapproval_extension VALUES
    (2, 2, '2025-03-08', 5000, '2025-03-09', 'EXT9', 4000);

INSERT INTO ins_document (idc_reqslno, idc_doctype, idc_filepath) VALUES
    ('1', 'Preapproval', 'a501.pdf');

-- E-claims

-- Look-up lists
