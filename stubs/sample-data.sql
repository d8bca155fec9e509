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
-- Physiotherapy (issue 8): two outpatient requests and one inpatient request, their schedules and notes.
INSERT INTO PHYSIO_SESSION (PSC_CODE, PSC_DESC) VALUES (81, 'Morning');
INSERT INTO PHYSIO_SESSION (PSC_CODE, PSC_DESC) VALUES (82, 'Evening');
INSERT INTO PHYSIO_PROCEDURE (PDC_CODE, PDC_DESC) VALUES ('8P1', 'Ultrasound therapy');
INSERT INTO PHYSIO_PROCEDURE (PDC_CODE, PDC_DESC) VALUES ('8P2', 'Interferential therapy');
INSERT INTO PHYSIO_PROCEDURE (PDC_CODE, PDC_DESC) VALUES ('8P3', 'Shoulder mobilisation');
INSERT INTO PHYSIO_REQUEST (PHYSIOCODE, PT_NO, OPIP, VISIT_NO, DO_CODE, PHY_DOCODE, REFEREDDOCTOR, PHN_REQDATE, PHY_STARTDATE, PHN_DURATION, TREATMENT) VALUES (801, 'P1001', 'OP', '8V01', 'D01', 'D02', 'Dr. Brown, Hill Clinic', '2026-11-02 00:00:00', '2026-11-03 00:00:00', 10, 'Lumbar strengthening with heat therapy');
INSERT INTO PHYSIO_REQUEST (PHYSIOCODE, PT_NO, OPIP, VISIT_NO, DO_CODE, PHY_DOCODE, REFEREDDOCTOR, PHN_REQDATE, PHY_STARTDATE, PHN_DURATION, TREATMENT) VALUES (802, 'P1002', 'OP', '8V02', 'D02', 'D02', NULL, '2026-10-05 00:00:00', '2026-10-06 00:00:00', 5, 'Frozen shoulder: mobilisation and home exercises');
INSERT INTO PHYSIO_REQUEST (PHYSIOCODE, PT_NO, OPIP, VISIT_NO, DO_CODE, PHY_DOCODE, REFEREDDOCTOR, PHN_REQDATE, PHY_STARTDATE, PHN_DURATION, TREATMENT) VALUES (803, 'P1001', 'IP', 'IP9001', 'D01', 'D02', NULL, '2026-12-11 00:00:00', '2026-12-11 00:00:00', 3, 'Chest physiotherapy and early mobilisation');
INSERT INTO PHYSIO_DIAGNOSIS (PDG_SLNO, PHYSIOCODE, DIAG_DESC, PDC_REMARKS) VALUES (8001, 801, 'Low back pain', 'chronic, 6 months');
INSERT INTO PHYSIO_DIAGNOSIS (PDG_SLNO, PHYSIOCODE, DIAG_DESC, PDC_REMARKS) VALUES (8002, 801, 'Sciatica', NULL);
INSERT INTO PHYSIO_DIAGNOSIS (PDG_SLNO, PHYSIOCODE, DIAG_DESC, PDC_REMARKS) VALUES (8003, 802, 'Adhesive capsulitis, left shoulder', 'after fall');
INSERT INTO PHYSIO_DIAGNOSIS (PDG_SLNO, PHYSIOCODE, DIAG_DESC, PDC_REMARKS) VALUES (8004, 803, 'Post-operative chest', NULL);
INSERT INTO PHYSIO_SCHEDULE (PHS_SLNO, PHYSIOCODE, PHY_DATE, PSC_CODE, PDC_CODE, PHY_REMARKS, PHY_STOPDATE, PHY_STOPREASON) VALUES (8001, 801, '2026-11-03 00:00:00', 81, '8P1', '10 minutes, low intensity', NULL, NULL);
INSERT INTO PHYSIO_SCHEDULE (PHS_SLNO, PHYSIOCODE, PHY_DATE, PSC_CODE, PDC_CODE, PHY_REMARKS, PHY_STOPDATE, PHY_STOPREASON) VALUES (8002, 801, '2026-11-03 00:00:00', 81, '8P2', NULL, '2026-11-05 00:00:00', 'Skin irritation');
INSERT INTO PHYSIO_SCHEDULE (PHS_SLNO, PHYSIOCODE, PHY_DATE, PSC_CODE, PDC_CODE, PHY_REMARKS, PHY_STOPDATE, PHY_STOPREASON) VALUES (8003, 802, '2026-10-06 00:00:00', 81, '8P3', 'Passive range of motion', NULL, NULL);
INSERT INTO PHYSIO_SCHEDULE (PHS_SLNO, PHYSIOCODE, PHY_DATE, PSC_CODE, PDC_CODE, PHY_REMARKS, PHY_STOPDATE, PHY_STOPREASON) VALUES (8004, 803, '2026-12-11 00:00:00', 81, '8P2', 'Bedside', NULL, NULL);
INSERT INTO PHYSIO_SCHEDULE (PHS_SLNO, PHYSIOCODE, PHY_DATE, PSC_CODE, PDC_CODE, PHY_REMARKS, PHY_STOPDATE, PHY_STOPREASON) VALUES (8005, 803, '2026-12-11 00:00:00', 82, '8P3', 'Walk in the corridor', NULL, NULL);
INSERT INTO PHYSIO_NOTE (PHT_SLNO, PHYSIOCODE, PHYCNT, PHY_RESULTDATE, PSC_CODE) VALUES (8001, 801, 1, '2026-11-03 10:00:00', 81);
INSERT INTO PHYSIO_NOTE (PHT_SLNO, PHYSIOCODE, PHYCNT, PHY_RESULTDATE, PSC_CODE) VALUES (8002, 801, 2, '2026-11-04 10:00:00', 81);
INSERT INTO PHYSIO_NOTE (PHT_SLNO, PHYSIOCODE, PHYCNT, PHY_RESULTDATE, PSC_CODE) VALUES (8003, 802, 1, '2026-10-06 09:00:00', 81);
INSERT INTO PHYSIO_NOTE_DETAIL (PTD_SLNO, PHT_SLNO, PDC_CODE, PTD_MACHINE, SRESULT, ADVICE) VALUES (8001, 8001, '8P1', 'Sonopuls 490', 'Tolerated well, pain 6/10 before and 4/10 after', 'Hot pack at home');
INSERT INTO PHYSIO_NOTE_DETAIL (PTD_SLNO, PHT_SLNO, PDC_CODE, PTD_MACHINE, SRESULT, ADVICE) VALUES (8002, 8001, '8P2', 'IFT unit A,IFT unit B', 'Mild tingling', NULL);
INSERT INTO PHYSIO_NOTE_DETAIL (PTD_SLNO, PHT_SLNO, PDC_CODE, PTD_MACHINE, SRESULT, ADVICE) VALUES (8003, 8002, '8P1', 'Sonopuls 490', 'Pain 3/10', 'Continue exercises');
INSERT INTO PHYSIO_NOTE_DETAIL (PTD_SLNO, PHT_SLNO, PDC_CODE, PTD_MACHINE, SRESULT, ADVICE) VALUES (8004, 8003, '8P3', NULL, 'Abduction up to 90 degrees', 'Pendulum exercises twice daily');
INSERT INTO PHYSIO_NOTE_THERAPIST (PTD_SLNO, DO_CODE) VALUES (8001, 'D02');
INSERT INTO PHYSIO_NOTE_THERAPIST (PTD_SLNO, DO_CODE) VALUES (8002, 'D02');
INSERT INTO PHYSIO_NOTE_THERAPIST (PTD_SLNO, DO_CODE) VALUES (8002, 'D01');
INSERT INTO PHYSIO_NOTE_THERAPIST (PTD_SLNO, DO_CODE) VALUES (8003, 'D02');
INSERT INTO PHYSIO_NOTE_THERAPIST (PTD_SLNO, DO_CODE) VALUES (8004, 'D02');
-- Dynamic forms (issue 8): a pain assessment form and the values saved for it at three consultations.
INSERT INTO DYNAMIC_FORM_ELEMENT (EDN_SLNO, EDN_TYPE, EDN_PARENTSLNO, EDN_ORDER, EDC_CONTROLTYPE, EDC_LABEL) VALUES (8001, '8PAIN', 0, 1, 'NEWDIV', 'Pain History');
INSERT INTO DYNAMIC_FORM_ELEMENT (EDN_SLNO, EDN_TYPE, EDN_PARENTSLNO, EDN_ORDER, EDC_CONTROLTYPE, EDC_LABEL) VALUES (8002, '8PAIN', 8001, 1, 'TEXTBOX', 'Site of pain');
INSERT INTO DYNAMIC_FORM_ELEMENT (EDN_SLNO, EDN_TYPE, EDN_PARENTSLNO, EDN_ORDER, EDC_CONTROLTYPE, EDC_LABEL) VALUES (8003, '8PAIN', 8001, 2, 'TEXTBOX', 'Pain score (0-10)');
INSERT INTO DYNAMIC_FORM_ELEMENT (EDN_SLNO, EDN_TYPE, EDN_PARENTSLNO, EDN_ORDER, EDC_CONTROLTYPE, EDC_LABEL) VALUES (8004, '8PAIN', 8001, 3, 'JUMPCHECKBOX', 'Radiating pain');
INSERT INTO DYNAMIC_FORM_ELEMENT (EDN_SLNO, EDN_TYPE, EDN_PARENTSLNO, EDN_ORDER, EDC_CONTROLTYPE, EDC_LABEL) VALUES (8005, '8PAIN', 8004, 1, 'TEXTAREA', 'Radiates to');
INSERT INTO DYNAMIC_FORM_ELEMENT (EDN_SLNO, EDN_TYPE, EDN_PARENTSLNO, EDN_ORDER, EDC_CONTROLTYPE, EDC_LABEL) VALUES (8006, '8PAIN', 0, 2, 'NEWDIV', 'Plan');
INSERT INTO DYNAMIC_FORM_ELEMENT (EDN_SLNO, EDN_TYPE, EDN_PARENTSLNO, EDN_ORDER, EDC_CONTROLTYPE, EDC_LABEL) VALUES (8007, '8PAIN', 8006, 1, 'LABEL', 'Review in two weeks if there is no relief.');
INSERT INTO DYNAMIC_FORM_ELEMENT (EDN_SLNO, EDN_TYPE, EDN_PARENTSLNO, EDN_ORDER, EDC_CONTROLTYPE, EDC_LABEL) VALUES (8008, '8PAIN', 8006, 2, 'TEXTAREA', 'Advice');
INSERT INTO DYNAMIC_FORM_DATA (ICC_SLNO, EDN_SLNO, PT_NO, OPNKEY, ICNSLNO, ICC_DATA, ICD_ENTDATE) VALUES (8001, 8002, 'P1001', '8OPN1', NULL, 'Lower back', '2026-11-02 11:00:00');
INSERT INTO DYNAMIC_FORM_DATA (ICC_SLNO, EDN_SLNO, PT_NO, OPNKEY, ICNSLNO, ICC_DATA, ICD_ENTDATE) VALUES (8002, 8003, 'P1001', '8OPN1', NULL, '6', '2026-11-02 11:00:00');
INSERT INTO DYNAMIC_FORM_DATA (ICC_SLNO, EDN_SLNO, PT_NO, OPNKEY, ICNSLNO, ICC_DATA, ICD_ENTDATE) VALUES (8003, 8004, 'P1001', '8OPN1', NULL, 'Yes', '2026-11-02 11:00:00');
INSERT INTO DYNAMIC_FORM_DATA (ICC_SLNO, EDN_SLNO, PT_NO, OPNKEY, ICNSLNO, ICC_DATA, ICD_ENTDATE) VALUES (8004, 8005, 'P1001', '8OPN1', NULL, 'Left leg, down to the knee', '2026-11-02 11:00:00');
INSERT INTO DYNAMIC_FORM_DATA (ICC_SLNO, EDN_SLNO, PT_NO, OPNKEY, ICNSLNO, ICC_DATA, ICD_ENTDATE) VALUES (8005, 8002, 'P1002', '8OPN2', NULL, 'Left shoulder', '2026-10-05 09:30:00');
INSERT INTO DYNAMIC_FORM_DATA (ICC_SLNO, EDN_SLNO, PT_NO, OPNKEY, ICNSLNO, ICC_DATA, ICD_ENTDATE) VALUES (8006, 8008, 'P1002', '8OPN2', NULL, 'Avoid lifting above the head', '2026-10-05 09:30:00');
INSERT INTO DYNAMIC_FORM_DATA (ICC_SLNO, EDN_SLNO, PT_NO, OPNKEY, ICNSLNO, ICC_DATA, ICD_ENTDATE) VALUES (8007, 8002, 'P1001', NULL, '8ICN1', 'Chest wall', '2026-12-11 08:00:00');
INSERT INTO DYNAMIC_FORM_DATA (ICC_SLNO, EDN_SLNO, PT_NO, OPNKEY, ICNSLNO, ICC_DATA, ICD_ENTDATE) VALUES (8008, 8003, 'P1001', NULL, '8ICN1', '3', '2026-12-11 08:00:00');
-- Inpatient prints (issue 5): a second admission (P1002), the doctors' rounds on both admissions
-- (today's and yesterday's, so the Doctor's Orders of the day have rows) and what was ordered in
-- them: ward medicines (one given at several times, one stopped, post-op orders) and investigations.
INSERT INTO IP_ADMISSION (IP_NO, PT_NO, IPD_DATE, IPD_DISCHARGEDATE, DO_CODE, NSC_CODE, BDC_NO) VALUES ('5IP2', 'P1002', '2026-12-08 14:20:00', NULL, 'D02', 'W1', 'A-15');
INSERT INTO IP_CONSULTATION (OPN_KEY, IP_NO, PT_NO, DO_CODE, ICN_DATE, CV_SLNO, TR_SLNO, IPOthrAdvice) VALUES (5001, 'IP9001', 'P1001', 'D01', datetime('now', 'localtime', 'start of day', '+9 hours'), '5CV1', NULL, 'Sit up in bed after meals.');
INSERT INTO IP_CONSULTATION (OPN_KEY, IP_NO, PT_NO, DO_CODE, ICN_DATE, CV_SLNO, TR_SLNO, IPOthrAdvice) VALUES (5002, 'IP9001', 'P1001', 'D01', datetime('now', 'localtime', 'start of day', '-1 day', '+9 hours'), '5CV1', NULL, NULL);
INSERT INTO IP_CONSULTATION (OPN_KEY, IP_NO, PT_NO, DO_CODE, ICN_DATE, CV_SLNO, TR_SLNO, IPOthrAdvice) VALUES (5003, '5IP2', 'P1002', 'D02', datetime('now', 'localtime', 'start of day', '+10 hours'), '5CV2', NULL, 'Keep the leg elevated.');
INSERT INTO IP_PRESCRIPTION (IPP_SLNO, OPN_KEY, IP_NO, PrescDate, itemslno, ItemCode, MedicineName, Dosage, UOM, MultipleFreq, Frequency, Route, Period, PeriodTypeDesc, Total_Qty, Status, Presctype) VALUES (5001, 5001, 'IP9001', datetime('now', 'localtime', 'start of day', '+9 hours'), 1, '5M01', 'INJ. CEFTRIAXONE 1 G', 1, 'VIAL', 'false', 'Twice a day', 'IV', 5, 'Days', 10, 2, 'Regular');
INSERT INTO IP_PRESCRIPTION (IPP_SLNO, OPN_KEY, IP_NO, PrescDate, itemslno, ItemCode, MedicineName, Dosage, UOM, MultipleFreq, Frequency, Route, Period, PeriodTypeDesc, Total_Qty, Status, Presctype) VALUES (5002, 5001, 'IP9001', datetime('now', 'localtime', 'start of day', '+9 hours'), 2, '5M02', 'TAB. PANTOPRAZOLE 40 MG', 1, 'TABLET', 'true', NULL, 'Oral', 5, 'Days', 10, 4, 'Regular');
INSERT INTO IP_PRESCRIPTION_DOSAGE (IMD_SLNO, OPN_KEY, IP_NO, ItemCode, Dose, DoseTime, Frequency, LINE_NO) VALUES (5001, 5001, 'IP9001', '5M02', 1, '06:00', 'Morning', 1);
INSERT INTO IP_PRESCRIPTION_DOSAGE (IMD_SLNO, OPN_KEY, IP_NO, ItemCode, Dose, DoseTime, Frequency, LINE_NO) VALUES (5002, 5001, 'IP9001', '5M02', 1, '18:00', 'Evening', 2);
INSERT INTO IP_PRESCRIPTION (IPP_SLNO, OPN_KEY, IP_NO, PrescDate, itemslno, ItemCode, MedicineName, Dosage, UOM, MultipleFreq, Frequency, Route, Period, PeriodTypeDesc, Total_Qty, Status, Presctype) VALUES (5003, 5002, 'IP9001', datetime('now', 'localtime', 'start of day', '-1 day', '+9 hours'), 1, '5M03', 'TAB. PARACETAMOL 500 MG', 1, 'TABLET', 'false', 'When needed', 'Oral', 3, 'Days', 6, 1, 'Regular');
INSERT INTO IP_PRESCRIPTION (IPP_SLNO, OPN_KEY, IP_NO, PrescDate, itemslno, ItemCode, MedicineName, Dosage, UOM, MultipleFreq, Frequency, Route, Period, PeriodTypeDesc, Total_Qty, Status, Presctype) VALUES (5004, 5003, '5IP2', datetime('now', 'localtime', 'start of day', '+10 hours'), 1, '5M04', 'INJ. TRAMADOL 50 MG', 1, 'AMPOULE', 'false', 'Once', 'IM', 1, 'Days', 1, 5, 'Regular');
INSERT INTO IP_PRESCRIPTION (IPP_SLNO, OPN_KEY, IP_NO, PrescDate, itemslno, ItemCode, MedicineName, Dosage, UOM, MultipleFreq, Frequency, Route, Period, PeriodTypeDesc, Total_Qty, Status, Presctype) VALUES (5005, 5003, '5IP2', datetime('now', 'localtime', 'start of day', '+10 hours'), 2, '5M05', 'INJ. ONDANSETRON 4 MG', 4, 'MG', 'false', 'Every 8 hours', 'IV', 1, 'Days', 3, 2, 'Post-Op');
INSERT INTO INVESTIGATION_ORDER (INV_SLNO, IP_NO, DISCHARGE, DO_CODE, INV_TYPE, INV_GROUP, Description, CPT, Qty, Remarks, IP_OPNKEY, ORDER_DATE) VALUES (5001, 'IP9001', 'N', 'D01', 1, 'Haematology', 'COMPLETE BLOOD COUNT', '85025', 1, 'Before 8 am', 5001, datetime('now', 'localtime', 'start of day', '+9 hours'));
INSERT INTO INVESTIGATION_ORDER (INV_SLNO, IP_NO, DISCHARGE, DO_CODE, INV_TYPE, INV_GROUP, Description, CPT, Qty, Remarks, IP_OPNKEY, ORDER_DATE) VALUES (5002, 'IP9001', 'N', 'D01', 2, 'Radiology', 'CHEST X-RAY PORTABLE', '71045', 1, NULL, 5002, datetime('now', 'localtime', 'start of day', '-1 day', '+9 hours'));
INSERT INTO INVESTIGATION_ORDER (INV_SLNO, IP_NO, DISCHARGE, DO_CODE, INV_TYPE, INV_GROUP, Description, CPT, Qty, Remarks, IP_OPNKEY, ORDER_DATE) VALUES (5003, '5IP2', 'N', 'D02', 2, 'Radiology', 'X-RAY LEFT FEMUR AP/LATERAL', '73552', 1, 'After the plaster', 5003, datetime('now', 'localtime', 'start of day', '+10 hours'));
-- Pre-discharge summaries (issue 5): the items the print shows, the summaries of both admissions
-- and the operation on P1002's.
INSERT INTO CLINICAL_SUMMARY_TEMPLATE (DTC_SLNO, DTC_DISPLAYDESC, DTC_PREDISDBCOULMNNAME, DTC_ORDER) VALUES (501, 'Presenting Complaints', 'CS_COMPLAINTS', 1);
INSERT INTO CLINICAL_SUMMARY_TEMPLATE (DTC_SLNO, DTC_DISPLAYDESC, DTC_PREDISDBCOULMNNAME, DTC_ORDER) VALUES (502, 'History', 'CS_HISTORY', 2);
INSERT INTO CLINICAL_SUMMARY_TEMPLATE (DTC_SLNO, DTC_DISPLAYDESC, DTC_PREDISDBCOULMNNAME, DTC_ORDER) VALUES (503, 'Examination', 'CS_EXAMINATION', 3);
INSERT INTO CLINICAL_SUMMARY_TEMPLATE (DTC_SLNO, DTC_DISPLAYDESC, DTC_PREDISDBCOULMNNAME, DTC_ORDER) VALUES (504, 'Investigations', 'CS_INVESTIGATIONS', 4);
INSERT INTO CLINICAL_SUMMARY_TEMPLATE (DTC_SLNO, DTC_DISPLAYDESC, DTC_PREDISDBCOULMNNAME, DTC_ORDER) VALUES (505, 'Course in Hospital', 'CS_COURSE', 5);
INSERT INTO CLINICAL_SUMMARY_TEMPLATE (DTC_SLNO, DTC_DISPLAYDESC, DTC_PREDISDBCOULMNNAME, DTC_ORDER) VALUES (506, 'Condition at Discharge', 'CS_CONDITION', 6);
INSERT INTO CLINICAL_SUMMARY (CS_SLNO, IP_NO, PT_NO, DO_CODE, OPN_KEY, CV_SLNO, CS_DATE, CS_COMPLAINTS, CS_HISTORY, CS_EXAMINATION, CS_INVESTIGATIONS, CS_COURSE, CS_CONDITION) VALUES (5001, 'IP9001', 'P1001', 'D01', 5001, '5CV1', '2026-12-14 17:00:00', 'Fever and productive cough for five days', 'Smoker, 10 pack-years', 'Crackles at the right base', 'Chest X-ray: right lower lobe consolidation', 'Improved on intravenous antibiotics', 'Stable, afebrile for 48 hours');
INSERT INTO CLINICAL_SUMMARY (CS_SLNO, IP_NO, PT_NO, DO_CODE, OPN_KEY, CV_SLNO, CS_DATE, CS_COMPLAINTS, CS_HISTORY, CS_EXAMINATION, CS_INVESTIGATIONS, CS_COURSE, CS_CONDITION) VALUES (5002, '5IP2', 'P1002', 'D02', 5003, '5CV2', '2026-12-14 16:00:00', 'Pain and swelling of the left thigh after a fall', NULL, 'Deformity of the left thigh', 'X-ray: mid-shaft fracture of the left femur', 'Intramedullary nailing on 09/12/2026', 'Walking with a frame');
INSERT INTO OPERATION_NOTE (OPR_SLNO, IP_NO, PT_NO, DO_CODE, OT_DATE, SP_CODE, SP_NAME, OPER_FINDINGS, DESC_PROC, POSTOPER) VALUES (5001, '5IP2', 'P1002', 'D02', '2026-12-09 08:30:00', '5SP1', 'Intramedullary nailing, left femur', 'Transverse mid-shaft fracture', 'Closed reduction and locked nailing', 'Fracture shaft of the left femur, fixed');
-- Discharge medication (issue 5): the discharge summaries of both admissions, their medicines (one
-- taken at several times, one changed later), advice as text and as a list, and diagnoses.
INSERT INTO DISCHARGE_SUMMARY (DS_SLNO, IP_NO, PT_NO, DO_CODE, CV_SLNO, TR_SLNO, DS_DATE, OthAdvice) VALUES (5001, 'IP9001', 'P1001', 'D01', '5CV1', NULL, '2026-12-15 11:00:00', 'Stop smoking.
Review in the chest clinic after two weeks.');
INSERT INTO DISCHARGE_SUMMARY (DS_SLNO, IP_NO, PT_NO, DO_CODE, CV_SLNO, TR_SLNO, DS_DATE, OthAdvice) VALUES (5002, '5IP2', 'P1002', 'D02', '5CV2', NULL, '2026-12-15 12:00:00', 'No weight on the left leg for six weeks.');
INSERT INTO DISCHARGE_MEDICINE (DSM_SLNO, DS_SLNO, IP_NO, PrescDate, MedDate, itemslno, ItemCode, MedicineName, Dosage, UOM, MultiFrequency, Frequency, Route, Period, PeriodTypeDesc, Total_Qty, REMARKS) VALUES (5001, 5001, 'IP9001', '2026-12-15 10:30:00', NULL, 1, '5D01', 'TAB. AMOXYCILLIN-CLAVULANATE 625 MG', '1', 'TABLET', 'N', 'Three times a day', 'Oral', 5, 'Days', 15, 'After food');
INSERT INTO DISCHARGE_MEDICINE (DSM_SLNO, DS_SLNO, IP_NO, PrescDate, MedDate, itemslno, ItemCode, MedicineName, Dosage, UOM, MultiFrequency, Frequency, Route, Period, PeriodTypeDesc, Total_Qty, REMARKS) VALUES (5002, 5001, 'IP9001', '2026-12-15 10:30:00', NULL, 2, '5D02', 'TAB. PREDNISOLONE 10 MG', '2', 'TABLET', 'Y', NULL, 'Oral', 5, 'Days', 15, 'Do not stop suddenly');
INSERT INTO DISCHARGE_MEDICINE_DOSAGE (DMD_SLNO, DS_SLNO, IP_NO, ItemCode, LINE_NO, ItemMultiDose, ItemMultiFreq, ItemMultiPeriod, ItemMultiPeriodDays) VALUES (5001, 5001, 'IP9001', '5D02', 1, '2', 'Morning', 5, 'Days');
INSERT INTO DISCHARGE_MEDICINE_DOSAGE (DMD_SLNO, DS_SLNO, IP_NO, ItemCode, LINE_NO, ItemMultiDose, ItemMultiFreq, ItemMultiPeriod, ItemMultiPeriodDays) VALUES (5002, 5001, 'IP9001', '5D02', 2, '1', 'Night', 5, 'Days');
INSERT INTO DISCHARGE_MEDICINE (DSM_SLNO, DS_SLNO, IP_NO, PrescDate, MedDate, itemslno, ItemCode, MedicineName, Dosage, UOM, MultiFrequency, Frequency, Route, Period, PeriodTypeDesc, Total_Qty, REMARKS) VALUES (5003, 5002, '5IP2', '2026-12-15 11:45:00', NULL, 1, '5D03', 'TAB. CALCIUM + VITAMIN D3', '1', 'TABLET', 'N', 'Once a day', 'Oral', 30, 'Days', 30, NULL);
INSERT INTO DISCHARGE_MEDICINE (DSM_SLNO, DS_SLNO, IP_NO, PrescDate, MedDate, itemslno, ItemCode, MedicineName, Dosage, UOM, MultiFrequency, Frequency, Route, Period, PeriodTypeDesc, Total_Qty, REMARKS) VALUES (5004, 5002, '5IP2', '2026-12-15 11:45:00', '2026-12-16 08:15:00', 2, '5D04', 'TAB. ASPIRIN 75 MG', '1', 'TABLET', 'N', 'Once a day', 'Oral', 6, 'Weeks', 42, 'Blood thinner');
INSERT INTO DISCHARGE_OTHER_ADVICE (DS_SLNO, OthItemSlno, IP_NO, OthMedName, OthDosage, OthFreq, OthRoute, OthRemark, OthPeriod, OthPeriodTypeDesc) VALUES (5002, 1, '5IP2', 'Ice pack on the thigh', 0, 'Three times a day', 'Local', '15 minutes each', 7, 'Days');
INSERT INTO DISCHARGE_OTHER_ADVICE (DS_SLNO, OthItemSlno, IP_NO, OthMedName, OthDosage, OthFreq, OthRoute, OthRemark, OthPeriod, OthPeriodTypeDesc) VALUES (5002, 2, '5IP2', 'Walking frame', 0, NULL, NULL, 'Until review', 0, NULL);
INSERT INTO DISCHARGE_DIAGNOSIS (DDG_SLNO, DS_SLNO, PT_NO, ICD_CODE, ICC_DESC, "PRIMARY", ODN_REPORT) VALUES (5001, 5001, 'P1001', 'J18.1', 'Lobar pneumonia, unspecified organism', 1, 0);
INSERT INTO DISCHARGE_DIAGNOSIS (DDG_SLNO, DS_SLNO, PT_NO, ICD_CODE, ICC_DESC, "PRIMARY", ODN_REPORT) VALUES (5002, 5001, 'P1001', 'J44.9', 'Chronic obstructive pulmonary disease', 2, 1);
INSERT INTO DISCHARGE_DIAGNOSIS (DDG_SLNO, DS_SLNO, PT_NO, ICD_CODE, ICC_DESC, "PRIMARY", ODN_REPORT) VALUES (5003, 5002, 'P1002', 'S72.3', 'Fracture of shaft of femur', 1, 0);
