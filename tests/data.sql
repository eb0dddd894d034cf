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

-- E-claims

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
