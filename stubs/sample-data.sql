-- Stand-in for a live hospital database: a few rows for trying the page by hand.
INSERT INTO HOSPITAL VALUES ('H01', 'City General Hospital', '12 Harbour Road', 'Port Town', '+1 555 0100', 'info@citygeneral.example', '/img');
INSERT INTO USERS VALUES ('U01', 'anna reception', 'H01');
INSERT INTO USERS VALUES ('U02', 'omar nurse', 'H01');
INSERT INTO HOSPITAL_SETTINGS VALUES ('H01', 'N', 'N', 'N', 'C', 'N', '', '/img');
INSERT INTO DOCTOR VALUES ('D01', 'Dr.', 'Sarah Okafor', 'MBBS, MD', 'Internal Medicine', 'GENERAL MEDICINE', 'REG-1001');
INSERT INTO DOCTOR VALUES ('D02', 'Dr.', 'Lukas Meyer', 'MBBS, MS', 'Orthopaedics', 'ORTHOPAEDICS', 'REG-2002');
INSERT INTO DOCTOR_SETTINGS VALUES ('D01', '', '', 'N', 'N', 'Dr.');
INSERT INTO PATIENT VALUES ('P1001', 'JOHN SMITH', '4 Elm Street', 'Flat 2', 'Port Town', 'North', 'M', '1980-05-14 00:00:00', '555-0111', 'john.smith@example.com', '555-0112', 'Teacher', 'Married', 'None', 'British', 'Mary Smith', 'Wife', 'Newspaper', '2023-01-10 00:00:00', 'D01', 'Dr. Brown', 'Hill Clinic');
INSERT INTO PATIENT VALUES ('P1002', 'AISHA KHAN', '9 Oak Avenue', NULL, 'Riverside', NULL, 'F', '1992-11-02 00:00:00', '555-0211', 'aisha.khan@example.com', '555-0212', 'Engineer', 'Single', 'Islam', 'Indian', 'Imran Khan', 'Brother', 'Website', '2024-03-22 00:00:00', 'D02', NULL, NULL);
INSERT INTO PATIENT_INSURANCE VALUES (1, 'P1001', 'Blue Shield', 'Family Gold', '2024-01-01 00:00:00', '2030-12-31 00:00:00', 'BS-778812', 'M-1001');
INSERT INTO PATIENT_INSURANCE VALUES (2, 'P1001', 'Care Plus', 'Basic', '2019-01-01 00:00:00', '2020-12-31 00:00:00', 'CP-100233', '');
INSERT INTO PATIENT_INSURANCE VALUES (3, 'P1002', 'Med Assure', 'Corporate', '2025-06-01 00:00:00', '2031-05-31 00:00:00', 'MA-55120', 'M-2002');
INSERT INTO INFO_SOURCE VALUES ('S1', 'Television');
INSERT INTO APPOINTMENT VALUES (501, 'H01', 'MORNING', 'S', 'Peter Novak', '22 Pine Lane, Riverside', '555-0311', 'p.novak@example.com', '555-0312', 'D02', 'M', '1975-02-03 00:00:00', 'S1', NULL);
INSERT INTO WARD (NSC_CODE, nsc_desc) VALUES ('W1', 'General Ward A');
INSERT INTO IP_ADMISSION (IP_NO, PT_NO, IPD_DATE, IPD_DISCHARGEDATE, DO_CODE, NSC_CODE, BDC_NO) VALUES ('IP9001', 'P1001', '2026-12-10 09:30:00', NULL, 'D01', 'W1', 'A-12');
