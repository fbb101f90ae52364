-- The tests' own rows (patients P9xx, doctors D9x, hospitals H9x). Loading it again replaces them;
-- it also replaces the rows of hospital_settings and clinical_param_settings.
BEGIN;
DELETE FROM ip_prescription WHERE opn_key IN (SELECT opn_key FROM ip_consultation WHERE pt_no LIKE 'P9%');
DELETE FROM ip_diagnosis WHERE opn_key IN (SELECT opn_key FROM ip_consultation WHERE pt_no LIKE 'P9%');
DELETE FROM ip_clinical_summary WHERE pt_no LIKE 'P9%';
DELETE FROM ip_consultation WHERE pt_no LIKE 'P9%';
DELETE FROM ot_surgery WHERE ip_no LIKE 'IP9%';
DELETE FROM discharge_doctor WHERE ds_slno IN (SELECT ds_slno FROM discharge_summary WHERE pt_no LIKE 'P9%');
DELETE FROM discharge_diagnosis WHERE ds_slno IN (SELECT ds_slno FROM discharge_summary WHERE pt_no LIKE 'P9%');
DELETE FROM discharge_surgery WHERE ds_slno IN (SELECT ds_slno FROM discharge_summary WHERE pt_no LIKE 'P9%');
DELETE FROM discharge_medicine WHERE ds_slno IN (SELECT ds_slno FROM discharge_summary WHERE pt_no LIKE 'P9%');
DELETE FROM discharge_medicine_dose WHERE ds_slno IN (SELECT ds_slno FROM discharge_summary WHERE pt_no LIKE 'P9%');
DELETE FROM discharge_other_advice WHERE ds_slno IN (SELECT ds_slno FROM discharge_summary WHERE pt_no LIKE 'P9%');
DELETE FROM discharge_summary WHERE pt_no LIKE 'P9%';
DELETE FROM lab_result WHERE pt_no LIKE 'P9%';
DELETE FROM radiology_report WHERE pt_no LIKE 'P9%';
DELETE FROM patient_allergy WHERE pt_no LIKE 'P9%';
DELETE FROM inpatient WHERE pt_no LIKE 'P9%';
DELETE FROM patient WHERE pt_no LIKE 'P9%';
DELETE FROM user_menu_rights WHERE ho_code = 'H91';
DELETE FROM doctor WHERE docode LIKE 'D9%';
DELETE FROM department WHERE dpc_code LIKE 'DP9%';
DELETE FROM hospital WHERE mh_code LIKE 'H9%';
DELETE FROM icd_master WHERE icd_code LIKE 'T9%';
DELETE FROM hospital_settings;
DELETE FROM clinical_param_settings;

INSERT INTO hospital VALUES
    ('H91', 'City General Hospital', '12 Lake Road', 'Kochi', NULL, NULL, '0484-2555000', 'info@citygeneral.example'),
    ('H92', 'Riverside Clinic', '3 River Lane', NULL, NULL, NULL, NULL, NULL);
INSERT INTO hospital_settings VALUES ('2020-01-01');
INSERT INTO clinical_param_settings VALUES ('0484-2555999');
INSERT INTO department VALUES ('DP91', 'CARDIOLOGY', NULL), ('DP92', 'ORTHOPAEDICS', 'DEPARTMENT OF ORTHOPAEDIC SURGERY AND TRAUMATOLOGY');
INSERT INTO doctor VALUES
    ('D91', 'Anita Rao', 'MD, DM', 'DP91', false,
     decode('89504e470d0a1a0a0000000d494844520000003c000000140803000000e6ddae1b00000006504c5445fcfcfc3a3a3a4c1a13630000002b4944415438cb6360180574008c8c8c646b24472799dac0fac8b58fdeeea4b7ffc8b18fa288274fe3c803006966002d731309330000000049454e44ae426082', 'hex'), 'image/png'),
    ('D92', 'Vikram Nair', 'MS Ortho', 'DP92', true, NULL, NULL),
    ('D93', 'Leela Menon', 'MBBS', 'DP91', false, NULL, NULL);
INSERT INTO user_menu_rights VALUES ('H91', 'U92', 'DS', 'S', 'ALLOW_ACCESS_SUMMARY');
INSERT INTO icd_master VALUES ('T91.0', 'Acute myocardial infarction of anterior wall'), ('T91.1', 'Essential hypertension'),
    ('T91.2', 'Type 2 diabetes mellitus'), ('T91.3', 'Fracture of neck of femur');

INSERT INTO patient VALUES
    ('P901', 'RAVI KUMAR', 'M', '1960-05-10', '14 & 15 Temple Street', 'Ernakulam', 'Kerala', 'Central'),
    ('P902', 'MARY THOMAS', 'F', '1941-02-01', NULL, NULL, NULL, 'North'),
    ('P903', 'JOHN PAUL', 'M', '1985-07-15', NULL, NULL, NULL, NULL),
    ('P904', 'SITA DEVI', 'F', '1970-03-03', NULL, NULL, NULL, NULL),
    ('P905', 'OLD ADMISSION', 'M', '1950-01-01', NULL, NULL, NULL, NULL),
    ('P906', 'TWO ADMISSIONS', 'F', '1990-09-09', NULL, NULL, NULL, NULL),
    ('P907', 'NO DOCTOR', 'M', '1980-01-01', NULL, NULL, NULL, NULL),
    ('P910', 'IN PATIENT', 'M', '1965-04-04', NULL, NULL, NULL, NULL),
    ('P911', 'EARLIER CONSULTS', 'F', '1975-05-05', NULL, NULL, NULL, NULL);
INSERT INTO inpatient VALUES
    ('IP901', 'P901', '2026-11-20 10:00', '2026-11-28 11:00', 'W2-14'),
    ('IP902', 'P902', '2026-11-01 08:00', '2026-11-03 09:30', 'ICU-2'),
    ('IP903', 'P903', '2026-10-01 08:00', '2026-10-04 08:00', 'W1-01'),
    ('IP904', 'P904', '2026-09-01 08:00', '2026-09-05 08:00', 'W1-02'),
    ('IP905', 'P905', '2019-06-01 08:00', '2019-06-05 08:00', 'W1-03'),
    ('IP906A', 'P906', '2025-03-01 08:00', '2025-03-10 08:00', 'W3-01'),
    ('IP906B', 'P906', '2026-10-01 08:00', '2026-10-05 08:00', 'W3-02'),
    ('IP906C', 'P906', '2024-01-01 08:00', '2024-01-05 08:00', 'W3-03'),
    ('IP907', 'P907', '2026-08-01 08:00', '2026-08-02 08:00', 'W1-04'),
    ('IP910', 'P910', '2026-12-01 09:00', NULL, 'W4-01'),
    ('IP911', 'P911', '2026-12-01 09:00', NULL, 'W4-02');
INSERT INTO patient_allergy VALUES ('P901', 'PENICILLIN'), ('P910', 'SULPHA DRUGS');

INSERT INTO discharge_summary (ds_slno, pt_no, ip_no, do_code, dsc_mhcode, sbp, dbp, weight, dsc_diagnosis, review_remarks,
    presentill, pastmedhist, riskfactors, dsc_clinicalsummary, dsc_clinical, xrayfind, suturermdate, discussion, dsc_course, treatment,
    dsc_preoperative, dsc_postopcourse, opnnotes, dsc_operprocd, dsc_dischargecondition, dsc_advice, physicalexam, reviewdate,
    dsn_reviewdays, dsn_reviewtype, dsn_diabetic, dsn_salt, dsc_disdate, prepared_code, signed_code, approvedcode, dsc_signauth)
VALUES (9001, 'P901', 'IP901', 'D91', 'H91', 130, 80, 72.5, 'Old healed tuberculosis', 'Cardiology OPD with reports',
    'Chest pain for two hours', 'Hypertensive for ten years', 'Smoker', 'Admitted with anterior wall MI', 'Pulse 96, chest clear',
    'Cardiomegaly on chest X-ray', '2026-12-05 10:00', 'Explained the prognosis', 'Thrombolysed; uneventful stay', 'Thrombolysis and antiplatelets',
    'Stabilised before angiography', 'No complications after angiography', 'Single vessel disease', 'Coronary angiography', 'Stable at discharge',
    'Avoid strenuous work', 'ECG: ST elevation V1-V4', '2026-12-12 09:30',
    2, 1, 1, 5, '2026-11-28 11:00', 'D93', 'D91', 'D91', 'Y');
INSERT INTO discharge_doctor (ds_slno, leftright, do_code, asstdo_code) VALUES (9001, 'LEFT', 'D91', 'D93'), (9001, 'RIGHT', 'D92', NULL);
INSERT INTO discharge_diagnosis (ds_slno, icd_code, odn_report) VALUES (9001, 'T91.0', 0), (9001, 'T91.1', 1);
INSERT INTO discharge_surgery VALUES (9001, '2026-11-22 14:00', 'CARDIOLOGY', 'Coronary angiography', 'LAD block', 'Via right radial', 'Single vessel disease');
INSERT INTO discharge_medicine (ds_slno, itemcode, brand_name, dsc_medicine, multidosemark, vsn_qty, uomalias, dsc_alias, dsn_days, remarks) VALUES
    (9001, 'M1', 'ECOSPRIN 75', 'ASPIRIN', 'N', 1, 'Tab', 'ONCE DAILY', 30, 'After food & at bedtime'),
    (9001, 'M2', 'METOLAR 25', 'METOPROLOL', 'Y', 1, 'Tab', NULL, 30, NULL);
INSERT INTO discharge_medicine_dose (ds_slno, itemcode, itemmultifreq, itemmultiperiod, itemmultiperioddays, itemmultidose) VALUES
    (9001, 'M2', 'Morning', 'for ', '10 days', 2), (9001, 'M2', 'Night', 'for ', '20 days', 0.5);
INSERT INTO discharge_other_advice VALUES (9001, 'Walking & yoga', '30 minutes a day');
INSERT INTO lab_result VALUES ('P901', '2026-11-22 08:00', 'Haemoglobin', '13.2', 'g/dL', '13-17'),
    ('P901', '2026-10-01 08:00', 'Serum Sodium', '138', 'mmol/L', '135-145');
INSERT INTO radiology_report VALUES ('P901', '2026-11-21 12:00', 'Chest X-ray PA', 'Cardiomegaly. Lung fields clear.');

-- A death, a treatment summary, review after days or months, the other diets and a multi-dose medicine with a zero dose.
INSERT INTO discharge_summary (ds_slno, pt_no, ip_no, do_code, dsc_mhcode, deathdate, drc_type, dsn_reviewdays, dsn_reviewtype, dsn_diabetic)
VALUES (9002, 'P902', 'IP902', 'D91', 'H91', '2026-11-03 09:30', 'Cardiogenic shock', 0, NULL, 0);
INSERT INTO discharge_summary (ds_slno, pt_no, ip_no, do_code, dsc_mhcode, tr_slno, dsn_reviewdays, dsn_reviewtype, dsn_diabetic)
VALUES (9003, 'P903', 'IP903', 'D91', 'H91', 5, 3, 0, 0);
INSERT INTO discharge_summary (ds_slno, pt_no, ip_no, do_code, dsc_mhcode, dsn_reviewdays, dsn_reviewtype, dsn_diabetic, dsn_k, dsn_protien, dsn_cals, dsn_fluids)
VALUES (9004, 'P904', 'IP904', 'D92', 'H91', 1, 2, 2, 2, 40, 1800, 1.5);
INSERT INTO discharge_diagnosis (ds_slno, icd_code, odn_report) VALUES (9004, 'T91.3', 0);
INSERT INTO discharge_medicine (ds_slno, itemcode, brand_name, dsc_medicine, multidosemark, vsn_qty, uomalias, dsn_days) VALUES
    (9004, 'M3', 'SHELCAL', 'CALCIUM', 'Y', 2, 'Tab', 60);
INSERT INTO discharge_medicine_dose (ds_slno, itemcode, itemmultifreq, itemmultiperiod, itemmultiperioddays, itemmultidose) VALUES
    (9004, 'M3', 'Morning', 'for ', '30 days', 1), (9004, 'M3', 'Night', 'for ', '30 days', 0);

-- An admission before the access-from date; a patient with three discharges, the oldest without a hospital code; a summary whose doctor is missing.
INSERT INTO discharge_summary (ds_slno, pt_no, ip_no, do_code, dsc_mhcode, dsc_course) VALUES
    (9005, 'P905', 'IP905', 'D91', 'H91', 'Course of the old admission'),
    (9061, 'P906', 'IP906A', 'D92', 'H92', 'Course of the first admission'),
    (9062, 'P906', 'IP906B', 'D91', 'H91', 'Course of the second admission'),
    (9063, 'P906', 'IP906C', 'D91', NULL, 'Course of the admission without a hospital code'),
    (9007, 'P907', 'IP907', 'D99', 'H91', 'Course without a doctor');

-- Pre-discharge: P910's consultations with D91; P911's newest has neither diagnosis nor medicines.
INSERT INTO ip_consultation VALUES
    (9101, 'IP910', 'P910', 'D91', '2026-12-02 10:00', NULL, NULL, NULL),
    (9102, 'IP910', 'P910', 'D91', '2026-12-10 10:00', 'Walk daily', 'Lipid profile after a month', 'Dyslipidaemia'),
    (9111, 'IP911', 'P911', 'D91', '2026-12-02 10:00', NULL, NULL, NULL),
    (9112, 'IP911', 'P911', 'D91', '2026-12-03 10:00', NULL, NULL, NULL),
    (9113, 'IP911', 'P911', 'D91', '2026-12-09 10:00', NULL, NULL, NULL);
INSERT INTO ip_diagnosis VALUES
    (9102, 'T91.0', 1, 0, '2026-12-10 10:00'), (9102, 'T91.1', 2, 1, '2026-12-10 10:00'),
    (9111, 'T91.2', 1, 0, '2026-12-02 10:00'), (9112, 'T91.3', 1, 0, '2026-12-03 10:00');
INSERT INTO ip_prescription (opn_key, medicinename, genericname, dosage, total_qty, remarks) VALUES
    (9101, 'ATORVA 10', 'ATORVASTATIN', '1 Tab', '30', 'At night'),
    (9102, 'ECOSPRIN 75', 'ASPIRIN', '1 Tab', '30', 'After food & water'),
    (9111, 'GLYCOMET 500', 'METFORMIN', '1 Tab', '60', 'After food');
INSERT INTO ip_clinical_summary (ip_no, pt_no, do_code, opn_key, presentill, pastmedhist, examination, course) VALUES
    ('IP910', 'P910', 'D91', 9102, 'Breathlessness on exertion', NULL, 'Bilateral basal crepitations', 'Improved with diuretics');
INSERT INTO ot_surgery VALUES ('IP910', '2026-12-05 09:00', 'Pacemaker implantation', 'CARDIOLOGY', 'Sick sinus', 'Dual chamber', 'Sick sinus syndrome');
INSERT INTO lab_result VALUES ('P910', '2026-12-04 08:00', 'Troponin I', '0.02', 'ng/mL', '< 0.04');
INSERT INTO radiology_report VALUES ('P910', '2026-12-03 12:00', 'Echocardiogram', 'EF 45 percent');
COMMIT;
