-- The tests' own rows, loaded over db/schema.sql.
INSERT INTO HOSPITAL VALUES ('T01', 'Test Valley Hospital', '1 Test Way', 'Testville', '+1 555 9000', 'desk@testvalley.example', '/img');
INSERT INTO USERS VALUES ('TU1', 'tina tester', 'T01');
INSERT INTO DOCTOR (DO_CODE, DOC_SALUTATION, DOC_NAME, DOC_QUALIFICATION, DOC_SPECIALITY, DEPT_NAME, DOC_REGNO) VALUES ('TD1', 'Dr.', 'Grace Hopper', 'MBBS', 'Cardiology', 'CARDIOLOGY', 'TR-1');
INSERT INTO DOCTOR (DO_CODE, DOC_SALUTATION, DOC_NAME, DOC_QUALIFICATION, DOC_SPECIALITY, DEPT_NAME, DOC_REGNO) VALUES ('TD2', 'Dr', 'Alan Turing', 'MD', 'Neurology', 'NEUROLOGY', 'TR-2');
INSERT INTO PATIENT VALUES ('TP1', 'MARTA LOPEZ', '7 Lake Road', 'Unit 5', 'Testville', 'East', 'F', '1985-06-01 00:00:00', '555-1001', 'marta@example.com', '555-1002', 'Pilot', 'Married', 'Catholic', 'Spanish', 'Juan Lopez', 'Husband', 'Radio', '2022-02-15 00:00:00', 'TD1', 'Dr. Who', 'Tardis Clinic');
INSERT INTO PATIENT VALUES ('TP2', 'KENJI SATO', '3 Hill Street', NULL, 'Oldtown', NULL, 'M', '1970-09-20 00:00:00', '555-2001', 'kenji@example.com', '555-2002', 'Chef', 'Widowed', 'Shinto', 'Japanese', '', '', 'Friend', '2021-07-04 00:00:00', 'TD2', NULL, NULL);
INSERT INTO PATIENT_INSURANCE VALUES (1, 'TP1', 'Harbor Health', 'Gold Plan', '2024-01-01 00:00:00', '2099-12-31 00:00:00', 'HH-123', 'MEM-1');
INSERT INTO PATIENT_INSURANCE VALUES (2, 'TP1', 'Old Mutual', 'Silver Plan', '2010-01-01 00:00:00', '2012-12-31 00:00:00', 'OM-999', '');
INSERT INTO PATIENT_INSURANCE VALUES (3, 'TP2', 'North Star', 'Basic Plan', '2023-01-01 00:00:00', '2098-01-01 00:00:00', 'NS-456', 'MEM-2');
INSERT INTO WARD (NSC_CODE, nsc_desc) VALUES ('TW1', 'Test Ward');
INSERT INTO IP_ADMISSION (IP_NO, PT_NO, IPD_DATE, IPD_DISCHARGEDATE, DO_CODE, NSC_CODE, BDC_NO) VALUES ('TIP1', 'TP1', '2026-12-01 08:00:00', NULL, 'TD1', 'TW1', 'B-7');
INSERT INTO IP_ADMISSION (IP_NO, PT_NO, IPD_DATE, IPD_DISCHARGEDATE, DO_CODE, NSC_CODE, BDC_NO) VALUES ('TIP2', 'TP2', '2026-11-20 10:00:00', '2026-11-25 12:00:00', 'TD2', 'TW1', 'B-9');
