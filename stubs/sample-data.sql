-- Stand-in for a live hospital database: a few rows for trying the page by hand.
INSERT INTO HOSPITAL VALUES ('H01', 'City General Hospital', '12 Harbour Road', 'Port Town', '+1 555 0100', 'info@citygeneral.example', '/img');
INSERT INTO USERS VALUES ('U01', 'anna reception', 'H01');
INSERT INTO USERS VALUES ('U02', 'omar nurse', 'H01');
INSERT INTO HOSPITAL_SETTINGS VALUES ('H01', 'N', 'N', 'N', 'C', 'N', '', '/img');
INSERT INTO DOCTOR (DO_CODE, DOC_SALUTATION, DOC_NAME, DOC_QUALIFICATION, DOC_SPECIALITY, DEPT_NAME, DOC_REGNO) VALUES ('D01', 'Dr.', 'Sarah Okafor', 'MBBS, MD', 'Internal Medicine', 'GENERAL MEDICINE', 'REG-1001');
INSERT INTO DOCTOR (DO_CODE, DOC_SALUTATION, DOC_NAME, DOC_QUALIFICATION, DOC_SPECIALITY, DEPT_NAME, DOC_REGNO) VALUES ('D02', 'Dr.', 'Lukas Meyer', 'MBBS, MS', 'Orthopaedics', 'ORTHOPAEDICS', 'REG-2002');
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
-- Outpatient slips: consultations of P1001 (with medicines, one taken at several times) and P1002
-- (no medicines), a review visit with its token, diagnoses, allergies, investigations, certificates,
-- vaccinations, the portal user and the chat-bot settings (host/start.sh sets their ports).
UPDATE DOCTOR SET SIG = X'89504E470D0A1A0A0000000D4948445200000018000000080800000000C6CA60BF0000001A4944415478DA63F88F0330902EC10096C4864813069B44A2E5008DDAA75958DFE2330000000049454E44AE426082' WHERE DO_CODE = 'D01';
INSERT INTO OP_CONSULTATION (OPN_KEY, VISIT_SLNO, PT_NO, DO_CODE, VISIT_DATE, INS_SLNO, HISTORY_OF_COMPLAINTS, OTHER_DIAGNOSIS, OTHER_INVGST, OTHER_PRESC_ADVICE, REVIEW_DATE, SIGN_AUTHORIZED, OPN_WEIGHT, OPN_HEIGHT, OPN_TOKEN, ERXREFNO) VALUES (3001, '301', 'P1001', 'D01', '2026-01-10 09:15:00', 1, 'Cough for a week', 'Mild dehydration', 'Repeat chest X-ray if no better', 'Drink plenty of water.
Avoid cold drinks.', '2026-01-24 00:00:00', 'Y', 78.5, 176, NULL, 'ERX-3001');
INSERT INTO OP_CONSULTATION (OPN_KEY, VISIT_SLNO, PT_NO, DO_CODE, VISIT_DATE, INS_SLNO, HISTORY_OF_COMPLAINTS, OTHER_DIAGNOSIS, OTHER_INVGST, OTHER_PRESC_ADVICE, REVIEW_DATE, SIGN_AUTHORIZED, OPN_WEIGHT, OPN_HEIGHT, OPN_TOKEN, ERXREFNO) VALUES (3002, '302', 'P1002', 'D02', '2026-02-03 11:40:00', 3, 'Knee pain after a fall', '', '', 'Rest the knee for two weeks.', NULL, 'N', 61, 165, NULL, 'ERX-3002');
INSERT INTO OP_CONSULTATION (OPN_KEY, VISIT_SLNO, PT_NO, DO_CODE, VISIT_DATE, INS_SLNO, SIGN_AUTHORIZED, OPN_TOKEN) VALUES (3003, '303', 'P1001', 'D01', '2026-01-24 10:00:00', NULL, 'N', 'A-17');
INSERT INTO PRESCRIPTION (PRS_SLNO, OPN_KEY, itemslno, ItemCode, MedicineName, GenericName, Strength, Dosage, UOM, Frequency, Frequency_RL, Route, Period, PeriodTypeDesc, Remarks, Remarks_RL, Total_Qty) VALUES (3001, 3001, 1, '3M01', 'AUGMENTIN', 'AMOXICILLIN + CLAVULANATE', '625 mg', 1, 'TABLET', 'Twice a day', 'दिन में दो बार', 'Oral', 5, 'Days', 'After food', 'भोजन के बाद', 10);
INSERT INTO PRESCRIPTION (PRS_SLNO, OPN_KEY, itemslno, ItemCode, MedicineName, GenericName, Strength, Dosage, UOM, MultipleFreq, MultiDosage, Route, Period, PeriodTypeDesc, Remarks, Total_Qty) VALUES (3002, 3001, 2, '3M02', 'WYSOLONE', 'PREDNISOLONE', '10 mg', 2, 'TABLET', 'true', '2 morning, 1 night', 'Oral', 5, 'Days', 'Do not stop suddenly', 15);
INSERT INTO PRESCRIPTION (PRS_SLNO, OPN_KEY, itemslno, ExternalMedicine, ExternalMedicineCode, MedicineName, GenericName, Strength, Dosage, UOM, Frequency, Route, Period, PeriodTypeDesc, Total_Qty, DISCMEDICINE) VALUES (3003, 3001, 3, 'Y', '3E01', 'BENADRYL SYRUP', 'DIPHENHYDRAMINE', '12.5 mg/5 ml', 5, 'ML', 'At night', 'Oral', 5, 'Days', 1, 'N');
INSERT INTO PRESCRIPTION_DOSAGE (MDS_SLNO, OPN_KEY, ItemCode, Dosage, Duration, VSNORDER, Frequency, DurationType, UOM, DoseTime, LINE_NO, Remarks) VALUES (3001, 3001, '3M02', 2, 5, 2, 'Morning', 'Days', 'TABLET', '08:00', 1, 'With breakfast');
INSERT INTO PRESCRIPTION_DOSAGE (MDS_SLNO, OPN_KEY, ItemCode, Dosage, Duration, VSNORDER, Frequency, DurationType, UOM, DoseTime, LINE_NO, Remarks) VALUES (3002, 3001, '3M02', 1, 5, 2, 'Night', 'Days', 'TABLET', '21:00', 2, NULL);
INSERT INTO OP_DIAGNOSIS (DG_SLNO, OPN_KEY, PT_NO, ICD_CODE, ICD_DESC, ICD_LEVEL, ICD_TYPE) VALUES (3001, 3001, 'P1001', 'J20.9', 'Acute bronchitis, unspecified', 1, 0);
INSERT INTO OP_DIAGNOSIS (DG_SLNO, OPN_KEY, PT_NO, ICD_CODE, ICD_DESC, ICD_LEVEL, ICD_TYPE) VALUES (3002, 3001, 'P1001', 'E86.0', 'Dehydration', 2, 0);
INSERT INTO OP_DIAGNOSIS (DG_SLNO, OPN_KEY, PT_NO, ICD_CODE, ICD_DESC, ICD_LEVEL, ICD_TYPE) VALUES (3003, 3002, 'P1002', 'S83.6', 'Sprain of the knee', 1, 0);
INSERT INTO ALLERGY (ALG_SLNO, PT_NO, ALG_KIND, GenericName, MedicineItem) VALUES (3001, 'P1001', 'D', 'PENICILLIN', NULL);
INSERT INTO ALLERGY (ALG_SLNO, PT_NO, ALG_KIND, ALGYTYPE, OtherAllergy) VALUES (3002, 'P1001', 'X', 'FOOD', 'PEANUTS');
INSERT INTO ALLERGY (ALG_SLNO, PT_NO, ALG_KIND, GenericName, MedicineItem) VALUES (3003, 'P1002', 'D', 'IBUPROFEN', 'BRUFEN');
INSERT INTO INVESTIGATION_ORDER (INV_SLNO, OPN_KEY, DO_CODE, INV_TYPE, INV_GROUP, Description, CPT, Qty, Remarks, FUTURE_DATE) VALUES (3001, 3001, 'D01', 1, 'Haematology', 'COMPLETE BLOOD COUNT', '85025', 1, 'Fasting not needed', NULL);
INSERT INTO INVESTIGATION_ORDER (INV_SLNO, OPN_KEY, DO_CODE, INV_TYPE, INV_GROUP, Description, CPT, Qty, Remarks, FUTURE_DATE) VALUES (3002, 3001, 'D01', 2, 'Radiology', 'CHEST X-RAY PA VIEW', '71046', 1, NULL, '2026-01-24 00:00:00');
INSERT INTO INVESTIGATION_ORDER (INV_SLNO, OPN_KEY, DO_CODE, INV_TYPE, INV_GROUP, Description, CPT, Qty, Remarks) VALUES (3003, 3002, 'D02', 2, 'Radiology', 'X-RAY RIGHT KNEE AP/LATERAL', '73562', 1, 'Weight bearing');
INSERT INTO INVESTIGATION_ORDER (INV_SLNO, IP_NO, DISCHARGE, DO_CODE, INV_TYPE, INV_GROUP, Description, CPT, Qty, Remarks) VALUES (3004, 'IP9001', 'Y', 'D01', 1, 'Biochemistry', 'SERUM CREATININE', '82565', 1, 'One week after discharge');
INSERT INTO CERTIFICATE (CERT_ID, PT_NO, DO_CODE, CERT_DATE, TemplateName, Certificate, ShowSignature) VALUES (3001, 'P1001', 'D01', '2026-01-10 09:40:00', 'Medical Certificate', '<p>This is to certify that Mr. John Smith was examined on 10/01/2026 for acute bronchitis and is advised rest from 10/01/2026 to 14/01/2026.</p>', 'Y');
INSERT INTO CERTIFICATE (CERT_ID, PT_NO, DO_CODE, CERT_DATE, TemplateName, Certificate, ShowSignature) VALUES (3002, 'P1002', 'D02', '2026-02-03 12:00:00', 'Fitness Certificate', '<p>This is to certify that Ms. Aisha Khan is fit to resume desk work from 17/02/2026.</p>', 'N');
INSERT INTO IMMUNIZATION (IMM_SLNO, PT_NO, IMM_TYPE, VACC_CODE, AGE, VACCINATION, DUE_DATE, END_DUEDATE, GIVEN_DATE, IMM_OPTIONAL, IMM_SELECTED) VALUES (3001, 'P1002', 'NIS', '3BCG', 'Birth', 'BCG', '1992-11-02 00:00:00', '1992-11-16 00:00:00', '1992-11-03 00:00:00', 'N', 'Y');
INSERT INTO IMMUNIZATION (IMM_SLNO, PT_NO, IMM_TYPE, VACC_CODE, AGE, VACCINATION, DUE_DATE, END_DUEDATE, GIVEN_DATE, IMM_OPTIONAL, IMM_SELECTED) VALUES (3002, 'P1002', 'NIS', '3OPV0', 'Birth', 'OPV 0', '1992-11-02 00:00:00', '1992-11-16 00:00:00', '1992-11-03 00:00:00', 'N', 'N');
INSERT INTO IMMUNIZATION (IMM_SLNO, PT_NO, IMM_TYPE, VACC_CODE, AGE, VACCINATION, DUE_DATE, END_DUEDATE, GIVEN_DATE, IMM_OPTIONAL, IMM_SELECTED) VALUES (3003, 'P1002', 'NIS', '3HEPB1', '6 Weeks', 'Hepatitis B 1', '1992-12-14 00:00:00', '1992-12-28 00:00:00', NULL, 'N', 'N');
INSERT INTO IMMUNIZATION (IMM_SLNO, PT_NO, IMM_TYPE, VACC_CODE, AGE, VACCINATION, DUE_DATE, END_DUEDATE, GIVEN_DATE, IMM_OPTIONAL, IMM_SELECTED) VALUES (3004, 'P1002', 'IAP', '3ROTA1', '6 Weeks', 'Rotavirus 1', '1992-12-14 00:00:00', '1992-12-28 00:00:00', NULL, 'Y', 'N');
INSERT INTO IMMUNIZATION (IMM_SLNO, PT_NO, IMM_TYPE, VACC_CODE, AGE, VACCINATION, DUE_DATE, END_DUEDATE, GIVEN_DATE, IMM_OPTIONAL, IMM_SELECTED) VALUES (3005, 'P1001', 'NIS', '3TD', '10 Years', 'Tetanus and diphtheria', '1990-05-14 00:00:00', '1990-06-14 00:00:00', '1990-05-20 00:00:00', 'N', 'N');
INSERT INTO PORTAL_SETTINGS (HO_CODE, PSC_DEFPORTALUSCODE) VALUES ('H01', 'U02');
INSERT INTO MOBAPP_SETTINGS (MSC_SLNO, MSC_HOSTIPADDRESS, msc_chatbotSendURL) VALUES (3, 'http://127.0.0.1:8471', 'http://127.0.0.1:8525/SendMessage');
INSERT INTO EMR_ITEM (EMI_SLNO, OPN_KEY, ITEM_TYPE, ITEM_CODE, DESCRIPTION, REMARKS, Period, PERIODTYPE) VALUES (3001, 3001, '1', '3C1', 'Cough', 'Dry, worse at night', 1, 2);
INSERT INTO EMR_ITEM (EMI_SLNO, OPN_KEY, ITEM_TYPE, ITEM_CODE, DESCRIPTION, REMARKS, Period, PERIODTYPE) VALUES (3002, 3001, '1', '3C2', 'Fever', 'Up to 38.5 C', 3, 1);
INSERT INTO EMR_ITEM (EMI_SLNO, OPN_KEY, ITEM_TYPE, ITEM_CODE, DESCRIPTION, REMARKS) VALUES (3003, 3001, '8', '3P1', 'Treatment Plan', 'Antibiotics for five days, review in two weeks');
