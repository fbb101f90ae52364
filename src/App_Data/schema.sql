-- The tables that the discharge summary reads (PostgreSQL). Applied by start.sh; safe to apply again.
CREATE TABLE IF NOT EXISTS hospital (
    mh_code varchar(10) PRIMARY KEY, hospitalname varchar(100) NOT NULL,
    hospitaladdress1 varchar(100), hospitaladdress2 varchar(100), hospitaladdress3 varchar(100), hospitaladdress4 varchar(100),
    hospitalphone varchar(40), hospitalemail varchar(100));
-- One row: summaries of admissions before dsaccessfrom need a right (NULL: no rule).
CREATE TABLE IF NOT EXISTS hospital_settings (dsaccessfrom timestamp);
CREATE TABLE IF NOT EXISTS clinical_param_settings (emergency_phno varchar(40));

CREATE TABLE IF NOT EXISTS department (
    dpc_code varchar(10) PRIMARY KEY, dpc_desc varchar(100) NOT NULL, dpc_headdissummprint varchar(200));
CREATE TABLE IF NOT EXISTS doctor (
    docode varchar(10) PRIMARY KEY, doc_name varchar(100) NOT NULL, doc_qual varchar(100),
    dpc_code varchar(10) NOT NULL REFERENCES department,
    enabletextselection boolean NOT NULL DEFAULT false, doc_signature bytea, doc_signaturetype varchar(40));
CREATE TABLE IF NOT EXISTS user_menu_rights (
    ho_code varchar(10) NOT NULL, user_code varchar(20) NOT NULL, module_code varchar(10) NOT NULL,
    menu_type varchar(5) NOT NULL, cmenu_uniqueid varchar(50) NOT NULL);

CREATE TABLE IF NOT EXISTS patient (
    pt_no varchar(20) PRIMARY KEY, patientname varchar(100) NOT NULL, sex char(1), ptd_dob date,
    address1 varchar(100), address2 varchar(100), address3 varchar(100), region varchar(50));
CREATE TABLE IF NOT EXISTS inpatient (
    ip_no varchar(20) PRIMARY KEY, pt_no varchar(20) NOT NULL REFERENCES patient,
    ipd_date timestamp NOT NULL, ipd_disc timestamp, bedno varchar(20));
CREATE TABLE IF NOT EXISTS patient_allergy (pt_no varchar(20) NOT NULL REFERENCES patient, meddesc varchar(100));
CREATE TABLE IF NOT EXISTS icd_master (icd_code varchar(10) PRIMARY KEY, icd_desc varchar(200) NOT NULL);

CREATE TABLE IF NOT EXISTS discharge_summary (
    ds_slno serial PRIMARY KEY, pt_no varchar(20) NOT NULL REFERENCES patient, ip_no varchar(20) NOT NULL REFERENCES inpatient,
    do_code varchar(10) NOT NULL, dsc_mhcode varchar(10) REFERENCES hospital, tr_slno integer, cv_slno integer,
    deathdate timestamp, drc_type text, sbp integer, dbp integer, weight numeric, hc numeric,
    dsc_diagnosis text, review_remarks text, presentill text, pastmedhist text, riskfactors text,
    dsc_clinicalsummary text, dsc_clinical text, xrayfind text, suturermdate timestamp, plasterrmdate timestamp,
    discussion text, dsc_course text, treatment text, dsc_preoperative text, dsc_postopcourse text, opnnotes text,
    dsc_operprocd text, dsc_dischargecondition text, dsc_advice text, physicalexam text,
    reviewdate timestamp, dsn_reviewdays integer NOT NULL DEFAULT 0, dsn_reviewtype integer,
    dsn_diabetic integer NOT NULL DEFAULT 0, dsn_k numeric, dsn_protien numeric, dsn_salt numeric, dsn_cals numeric, dsn_fluids numeric,
    dsc_disdate timestamp, prepared_code varchar(10), signed_code varchar(10), approvedcode varchar(10),
    dsc_signauth char(1) NOT NULL DEFAULT 'N');
-- leftright: LEFT or RIGHT column of the summary's doctors; asstdo_code: an assistant under the main doctor.
CREATE TABLE IF NOT EXISTS discharge_doctor (
    dd_slno serial PRIMARY KEY, ds_slno integer NOT NULL REFERENCES discharge_summary, leftright varchar(5) NOT NULL,
    do_code varchar(10) NOT NULL REFERENCES doctor, asstdo_code varchar(10) REFERENCES doctor);
-- odn_report 1: a provisional diagnosis.
CREATE TABLE IF NOT EXISTS discharge_diagnosis (
    odn_slno serial PRIMARY KEY, ds_slno integer NOT NULL REFERENCES discharge_summary,
    icd_code varchar(10) NOT NULL REFERENCES icd_master, odn_report integer NOT NULL DEFAULT 0);
CREATE TABLE IF NOT EXISTS discharge_surgery (
    ds_slno integer NOT NULL REFERENCES discharge_summary, surgdate timestamp, speciality varchar(100), surgname varchar(200),
    operfindings text, description text, postoperdiagn text);
-- multidosemark Y: the doses are the medicine's rows in discharge_medicine_dose.
CREATE TABLE IF NOT EXISTS discharge_medicine (
    dsm_slno serial PRIMARY KEY, ds_slno integer NOT NULL REFERENCES discharge_summary, itemcode varchar(20) NOT NULL,
    brand_name varchar(100) NOT NULL, dsc_medicine varchar(100) NOT NULL, multidosemark char(1) NOT NULL DEFAULT 'N',
    vsn_qty numeric, uomalias varchar(20), dsc_alias varchar(50), dsn_days integer, remarks varchar(200));
CREATE TABLE IF NOT EXISTS discharge_medicine_dose (
    dmd_slno serial PRIMARY KEY, ds_slno integer NOT NULL REFERENCES discharge_summary, itemcode varchar(20) NOT NULL,
    itemmultifreq varchar(50), itemmultiperiod varchar(50), itemmultiperioddays varchar(50), itemmultidose numeric);
CREATE TABLE IF NOT EXISTS discharge_other_advice (
    ds_slno integer NOT NULL REFERENCES discharge_summary, other_med varchar(200), other_rem varchar(200));

CREATE TABLE IF NOT EXISTS lab_result (
    pt_no varchar(20) NOT NULL REFERENCES patient, result_date timestamp NOT NULL, test_name varchar(100) NOT NULL,
    result_value varchar(50), units varchar(20), normal_range varchar(50));
CREATE TABLE IF NOT EXISTS radiology_report (
    pt_no varchar(20) NOT NULL REFERENCES patient, report_date timestamp NOT NULL, study_name varchar(100) NOT NULL, report text);

-- The pre-discharge summary: the doctor's in-patient consultations and what they hold.
CREATE TABLE IF NOT EXISTS ip_consultation (
    opn_key serial PRIMARY KEY, ip_no varchar(20) NOT NULL REFERENCES inpatient, pt_no varchar(20) NOT NULL REFERENCES patient,
    do_code varchar(10) NOT NULL REFERENCES doctor, consultdate timestamp NOT NULL,
    ipothradvice text, ipothrinvestigation text, ipothrdiagnosis text);
-- icd_type 1: a provisional diagnosis.
CREATE TABLE IF NOT EXISTS ip_diagnosis (
    opn_key integer NOT NULL REFERENCES ip_consultation, icd_code varchar(10) NOT NULL REFERENCES icd_master,
    icd_level integer NOT NULL DEFAULT 1, icd_type integer NOT NULL DEFAULT 0, vsd_date timestamp NOT NULL);
CREATE TABLE IF NOT EXISTS ip_prescription (
    ipp_slno serial PRIMARY KEY, opn_key integer NOT NULL REFERENCES ip_consultation, medicinename varchar(100) NOT NULL,
    genericname varchar(100) NOT NULL, dosage varchar(50), total_qty varchar(20), remarks varchar(200));
CREATE TABLE IF NOT EXISTS ot_surgery (
    ip_no varchar(20) NOT NULL REFERENCES inpatient, ot_date timestamp, oprprocedure varchar(200), sp_name varchar(100),
    oper_findings text, desc_proc text, postoper text);
-- Each section of the pre-discharge summary: its column of ip_clinical_summary (NULL: the section is left out) and its heading.
CREATE TABLE IF NOT EXISTS clinical_summary_template (
    dtc_order integer PRIMARY KEY, dtc_predisdbcoulmnname varchar(30) NOT NULL, dtc_displaydesc varchar(100) NOT NULL);
INSERT INTO clinical_summary_template VALUES (1, 'presentill', 'History of present illness'), (2, 'pastmedhist', 'Past medical history'),
    (3, 'examination', 'History And Examination'), (4, 'course', 'Course in Hospital'), (5, 'dischargecondition', 'Discharge condition')
    ON CONFLICT DO NOTHING;
CREATE TABLE IF NOT EXISTS ip_clinical_summary (
    cs_slno serial PRIMARY KEY, ip_no varchar(20) NOT NULL REFERENCES inpatient, pt_no varchar(20) NOT NULL REFERENCES patient,
    do_code varchar(10) NOT NULL REFERENCES doctor, opn_key integer REFERENCES ip_consultation,
    presentill text, pastmedhist text, examination text, course text, dischargecondition text);
