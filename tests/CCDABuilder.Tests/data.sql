-- A small practice for the tests and the README example (run after src/Database/schema.sql).
-- Patient 1 has an active case (2, Back Pain) with three visits in December 2024 and a case with no
-- visits (1, Annual Exam); patient 2 has visits only in 2023; patient 3 has no cases (a referral).

INSERT INTO mu_setup (ccr_path) VALUES ('/tmp');

INSERT INTO ethnicity (ethnicity_id, description) VALUES
    (1, 'Not Hispanic or Latino'),
    (2, 'Hispanic or Latino');

INSERT INTO language (language_id, iso2_code, description) VALUES
    (1, 'en', 'English'),
    (2, 'es', 'Spanish');

INSERT INTO patient (patient_id, last_name, first_name, title, ssn, address_1, address_2, city, state, zip, phone_1, sex, race, date_of_birth, ethnicity_id, language_id) VALUES
    (1, 'Walker', 'Alice', 'Mrs', '123-45-6789', '12 Elm Street', 'Apt 4', 'Springfield', 'IL', '62701', '217-555-0101', 'Female', 'White', '1970-03-15', 1, 1),
    (2, 'Brown', 'Robert', 'Mr', '987-65-4321', '8 Oak Avenue', '', 'Springfield', 'IL', '62702', '217-555-0102', 'Male', 'Black or African American', '1985-07-04', NULL, 2),
    (3, 'Davis', 'Carol', 'Dr', '', '400 Medical Plaza', 'Suite 200', 'Springfield', 'IL', '62703', '217-555-0103', 'Female', 'Asian', '1965-01-20', 1, 1);

INSERT INTO providers (provider_id, first_name, last_name, license_no, npi, phone1) VALUES
    (1, 'John', 'Smith', 'IL-036-1001', '1234567893', '217-555-0200'),
    (2, 'Mary', 'Jones', 'IL-036-1002', '1245319599', '217-555-0201');

INSERT INTO offices (office_id, name, address1, address2, city, state, zip, phone1) VALUES
    (1, 'Springfield Spine Center', '100 Main Street', 'Suite 1', 'Springfield', 'IL', '62701', '217-555-0300');

INSERT INTO case_type (case_type_id, description) VALUES
    (1, 'Annual Exam'),
    (2, 'Back Pain');

INSERT INTO cases (case_id, patient_id, provider_id, office_id, case_type_id, status, case_description, start_visit_count_at) VALUES
    (1, 1, 2, 1, 1, 'Active', '', 0),
    (2, 1, 1, 1, 2, 'Active', 'Low back pain after lifting', 0),
    (3, 2, 1, 1, 1, NULL, 'Yearly physical', 0);

INSERT INTO visits (visit_id, patient_id, case_id, visit_type_id, visit_date) VALUES
    (101, 1, 2, 1, '2024-12-02'),
    (102, 1, 2, 1, '2024-12-09'),
    (103, 1, 2, 1, '2024-12-16'),
    (201, 2, 3, 1, '2023-06-05');

INSERT INTO phys_exam_daily_treatments (visit_id, treating_provider_id) VALUES
    (101, 1),
    (102, 1),
    (103, 1),
    (201, 1);

INSERT INTO diagnostic_codes (diagnostic_id, description, code, is_icd10) VALUES
    (1, 'Low back pain', 'M54.5', 'Y'),
    (2, 'Essential hypertension', 'I10', 'Y'),
    (3, 'Sciatica', 'M54.3', 'Y');

-- Visit 101 has a diagnosis without a SNOMED code.
INSERT INTO phys_exam_diagnosis (visit_id, diagnostic_id, snomed_ct_id, onset_dt) VALUES
    (101, 3, NULL, '2024-12-02'),
    (102, 1, 279039007, '2024-12-09'),
    (103, 1, 279039007, '2024-12-16'),
    (103, 2, 59621000, '2020-05-01'),
    (201, 2, 59621000, '2020-05-01');

INSERT INTO medicalhistory (case_id, smoker, snomed_ct_id, smoke_start_year, smoke_end_year) VALUES
    (2, 'Former smoker', 8517006, '1990', '2010');

INSERT INTO patient_medications (patient_id, medication, dose, route, frequency, form, rxnorm_id, generic_name, status, strength_value, strength_unit, dose_unit, quantity, quantity_unit, ndc_code, patient_notes, effective_dt, closed_dt) VALUES
    (1, 'Zestril', '1', 'By Mouth', 'Once daily', 'Tablet', '314076', 'Lisinopril', 'Active', '10', 'mg', 'tablet', '30', 'tablet', '00310-0131-39', 'Take in the morning', '2020-05-01', NULL),
    (1, 'Glucophage', '1', 'By Mouth', 'Twice daily', 'Tablet', '861007', 'Metformin', 'Inactive', '500', 'mg', 'tablet', '60', 'tablet', '', '', '2018-02-01', '2019-02-01'),
    (2, 'Norvasc', '1', 'By Mouth', 'Once daily', 'Tablet', '197361', 'Amlodipine', 'Active', '5', 'mg', 'tablet', '30', 'tablet', '', '', '2022-01-10', NULL);

-- Administered on 11/20, 12/16 and 12/20/2024: only the middle one lies within the visits' dates.
INSERT INTO patient_meds_administered (patient_id, medication, dose, route, frequency, form, rxnorm_id, generic_name, status, strength_value, strength_unit, dose_unit, quantity, quantity_unit, ndc_code, patient_notes, effective_dt, closed_dt) VALUES
    (1, 'Toradol', '1', 'Intramuscular', 'Once', 'Injection', '834022', 'Ketorolac', 'Completed', '30', 'mg', 'mL', '1', 'mL', '', '', '2024-11-20', '2024-11-20'),
    (1, 'Motrin', '2', 'By Mouth', 'Once', 'Tablet', '197805', 'Ibuprofen', 'Completed', '400', 'mg', 'tablet', '2', 'tablet', '', 'Given in office', '2024-12-16', '2024-12-16'),
    (1, 'Medrol', '1', 'By Mouth', 'Once', 'Tablet', '259966', 'Methylprednisolone', 'Completed', '4', 'mg', 'tablet', '1', 'tablet', '', '', '2024-12-20', '2024-12-20');

INSERT INTO patient_medication_allergy (patient_id, medication, reaction, status, rxcui, ndc_code, snomed_code, effective_dt, closed_dt) VALUES
    (1, 'Penicillin', 'Hives', 'Active', '7980', '', 247472004, '2001-08-01', NULL),
    (1, 'Codeine', 'Nausea', 'Inactive', '2670', '', 422587007, '2010-03-01', '2015-03-01');

-- Lab 1 is a plain result in range, lab 2 a messaged one with observations, lab 3 out of range.
INSERT INTO patient_lab_results (lab_result_id, patient_id, test_date, test_type, test_name, abnormal_flag, normal_value, test_result_value, test_unit_measure, loinc_code, message_created_dt) VALUES
    (1, 1, '2024-12-16', 'Blood', 'Hemoglobin A1c', 'N', '4.0-5.6', '5.4', '%', '4548-4', NULL),
    (2, 1, '2024-12-16', 'Blood', 'Basic metabolic panel', '', '', '', '', '24320-4', '2024-12-17'),
    (3, 1, '2024-11-01', 'Blood', 'Cholesterol', 'H', '<200', '230', 'mg/dL', '2093-3', NULL);

INSERT INTO patient_lab_results_observ (lab_result_id, obs_identifier, obs_text, unit_identifier, obs_result, abnormal_flags, reference_range, obs_dt) VALUES
    (2, '2345-7', 'Glucose', 'mg/dL', '98', 'N', '70-99', '2024-12-16 09:30:00'),
    (2, '2160-0', 'Creatinine', 'mg/dL', '1.4', 'H', '0.6-1.2', '2024-12-16 09:30:00');

INSERT INTO image_areas (image_areas_id, description) VALUES
    (1, 'Lower back'),
    (2, 'Left leg');

INSERT INTO patient_complaints (visit_id, image_areas_id, severity, overall_comments) VALUES
    (103, 1, 'Moderate', 'Pain when bending'),
    (101, 2, 'Mild', 'Tingling down the leg');

-- The last visit's height has feet but no inches.
INSERT INTO phy_exam_vital_men_post (visit_id, vital_height_feet, vital_height_inches, vital_weight, vital_bp_part1, vital_bp_part2, vital_bmi_score) VALUES
    (101, '5', '6', 152, '128', '82', '24.5'),
    (103, '5', NULL, 150, '124', '80', '24.2');

INSERT INTO cpt_codes (cpt_code_id, description, cpt_code) VALUES
    (1, 'Office visit, established patient', '99213'),
    (2, 'Spinal manipulation', '229070002');

INSERT INTO phys_exam_charges (visit_id, cpt_code_id) VALUES
    (101, 1),
    (103, 1),
    (103, 2);

INSERT INTO vaccine_codes (vaccine_id, full_name, cvx_code) VALUES
    (1, 'Influenza, seasonal, injectable, preservative free', '140'),
    (2, 'Hepatitis B vaccine, adult dosage', '8');

INSERT INTO refusal_codeset_nip002 (refusal_codeset_nip002_id, description, code_value) VALUES
    (1, 'Patient decision', '03');

INSERT INTO patient_vaccinations (patient_id, vaccine_id, refusal_codeset_id, start_dt, injection_amount, injection_units_type, completion_status) VALUES
    (1, 1, NULL, '2024-10-15', '0.5', 'mL', 'Completed'),
    (1, 2, 1, '2024-12-16', NULL, NULL, 'Refused');

INSERT INTO patient_care_additional (patient_id, provider_id, office_id, referral_patient_id, care_type, status, description, goal, snomed_ct_id, start_dt) VALUES
    (1, NULL, NULL, NULL, 'FUNCTION', 'Active', 'Difficulty bending', NULL, 282971008, '2024-12-02'),
    (1, 2, 1, NULL, 'CARETEAM', 'Active', 'Physical therapist', NULL, NULL, '2024-12-16'),
    (1, NULL, NULL, NULL, 'CAREPLAN', 'Active', 'Physical therapy twice weekly', 'Walk 30 minutes without pain', 91251008, '2024-12-16'),
    (1, NULL, NULL, 3, 'REFERRAL', 'Active', 'Orthopedic evaluation', 'Rule out disc herniation', NULL, '2024-12-16'),
    (1, NULL, NULL, NULL, 'INSTRUCT', 'Active', 'Apply heat 20 minutes three times a day', NULL, NULL, '2024-12-16'),
    (1, 1, 1, NULL, 'FUTURE', 'Active', 'Follow-up visit', NULL, NULL, '2025-01-10'),
    (1, 1, 1, NULL, 'FUTURE', 'Active', 'Earlier follow-up', NULL, NULL, '2024-11-01');

INSERT INTO orders (order_id, description, coding_system, code) VALUES
    (1, 'Lumbar spine X-ray', 'CPT', '72100'),
    (2, 'MRI lumbar spine', 'LOINC', '24990-4'),
    (3, 'Complete blood count', 'LOINC', '58410-2');

-- Order 1 is pending up to the last visit, order 2 after it, order 3 is done.
INSERT INTO patient_orders (patient_order_id, patient_id, order_type, status, test_dt) VALUES
    (1, 1, 'Radiology', 'Pending', '2024-12-10'),
    (2, 1, 'Radiology', 'Pending', '2025-01-15'),
    (3, 1, 'Laboratory', 'Complete', '2024-12-05');

INSERT INTO patient_orders_detail (patient_order_id, order_id) VALUES
    (1, 1),
    (2, 2),
    (3, 3);

INSERT INTO education (education_id, description, launch_path) VALUES
    (1, 'Back pain exercises', 'https://medlineplus.gov/backpain.html');

INSERT INTO patient_education (patient_id, education_id, create_dt) VALUES
    (1, 1, '2024-12-16');
