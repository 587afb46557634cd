-- The practice database tables and columns the CCDA builder reads and writes (SQL Server).

CREATE TABLE patient (
    patient_id int NOT NULL,
    last_name varchar(50),
    first_name varchar(50),
    title varchar(20),
    ssn varchar(11),
    address_1 varchar(100),
    address_2 varchar(100),
    city varchar(50),
    state varchar(2),
    zip varchar(10),
    phone_1 varchar(20),
    sex varchar(10),
    race varchar(50),
    date_of_birth datetime,
    ethnicity_id int,
    language_id int
);

CREATE TABLE ethnicity (
    ethnicity_id int NOT NULL,
    description varchar(50)
);

CREATE TABLE language (
    language_id int NOT NULL,
    iso2_code varchar(2),
    description varchar(50)
);

CREATE TABLE providers (
    provider_id int NOT NULL,
    first_name varchar(50),
    last_name varchar(50),
    license_no varchar(20),
    npi varchar(10),
    phone1 varchar(20)
);

CREATE TABLE offices (
    office_id int NOT NULL,
    name varchar(100),
    address1 varchar(100),
    address2 varchar(100),
    city varchar(50),
    state varchar(2),
    zip varchar(10),
    phone1 varchar(20)
);

CREATE TABLE cases (
    case_id int NOT NULL,
    patient_id int NOT NULL,
    provider_id int,
    office_id int,
    case_type_id int,
    status varchar(20),
    case_description varchar(100),
    start_visit_count_at int
);

CREATE TABLE case_type (
    case_type_id int NOT NULL,
    description varchar(50)
);

CREATE TABLE visits (
    visit_id int NOT NULL,
    patient_id int NOT NULL,
    case_id int,
    visit_type_id int,
    visit_date datetime
);

CREATE TABLE phys_exam_diagnosis (
    visit_id int NOT NULL,
    diagnostic_id int NOT NULL,
    snomed_ct_id bigint NULL,
    onset_dt datetime
);

CREATE TABLE diagnostic_codes (
    diagnostic_id int NOT NULL,
    description varchar(255),
    code varchar(10),
    is_icd10 varchar(1)
);

CREATE TABLE phys_exam_daily_treatments (
    visit_id int NOT NULL,
    treating_provider_id int
);

CREATE TABLE patient_care_additional (
    patient_id int NOT NULL,
    provider_id int,
    office_id int,
    referral_patient_id int,
    care_type varchar(10),
    status varchar(20),
    description varchar(255),
    goal varchar(255),
    snomed_ct_id bigint,
    start_dt datetime
);

CREATE TABLE patient_medications (
    patient_id int NOT NULL,
    medication varchar(100),
    dose varchar(20),
    route varchar(50),
    frequency varchar(50),
    form varchar(50),
    rxnorm_id varchar(20),
    generic_name varchar(100),
    status varchar(20),
    strength_value varchar(20),
    strength_unit varchar(20),
    dose_unit varchar(20),
    quantity varchar(20),
    quantity_unit varchar(20),
    ndc_code varchar(20),
    patient_notes varchar(255),
    effective_dt datetime,
    closed_dt datetime
);

CREATE TABLE patient_meds_administered (
    patient_id int NOT NULL,
    medication varchar(100),
    dose varchar(20),
    route varchar(50),
    frequency varchar(50),
    form varchar(50),
    rxnorm_id varchar(20),
    generic_name varchar(100),
    status varchar(20),
    strength_value varchar(20),
    strength_unit varchar(20),
    dose_unit varchar(20),
    quantity varchar(20),
    quantity_unit varchar(20),
    ndc_code varchar(20),
    patient_notes varchar(255),
    effective_dt datetime,
    closed_dt datetime
);

CREATE TABLE patient_medication_allergy (
    patient_id int NOT NULL,
    medication varchar(100),
    reaction varchar(100),
    status varchar(20),
    rxcui varchar(20),
    ndc_code varchar(20),
    snomed_code int,
    effective_dt datetime,
    closed_dt datetime
);

CREATE TABLE patient_lab_results (
    lab_result_id int NOT NULL,
    patient_id int NOT NULL,
    test_date datetime,
    test_type varchar(50),
    test_name varchar(100),
    abnormal_flag varchar(10),
    normal_value varchar(50),
    test_result_value varchar(50),
    test_unit_measure varchar(20),
    loinc_code varchar(20),
    message_created_dt datetime
);

CREATE TABLE patient_lab_results_observ (
    lab_result_id int NOT NULL,
    obs_identifier varchar(20),
    obs_text varchar(100),
    unit_identifier varchar(20),
    obs_result varchar(50),
    abnormal_flags varchar(10),
    reference_range varchar(50),
    obs_dt datetime
);

CREATE TABLE medicalhistory (
    case_id int NOT NULL,
    smoker varchar(50),
    snomed_ct_id bigint,
    smoke_start_year varchar(4),
    smoke_end_year varchar(4)
);

CREATE TABLE mu_setup (
    ccr_path varchar(255)
);

CREATE TABLE patient_complaints (
    visit_id int NOT NULL,
    image_areas_id int,
    severity varchar(20),
    overall_comments varchar(255)
);

CREATE TABLE image_areas (
    image_areas_id int NOT NULL,
    description varchar(100)
);

CREATE TABLE phy_exam_vital_men_post (
    visit_id int NOT NULL,
    vital_height_feet varchar(2),
    vital_height_inches varchar(2),
    vital_weight smallint,
    vital_bp_part1 varchar(3),
    vital_bp_part2 varchar(3),
    vital_bmi_score varchar(10)
);

CREATE TABLE phys_exam_charges (
    visit_id int NOT NULL,
    cpt_code_id int
);

CREATE TABLE cpt_codes (
    cpt_code_id int NOT NULL,
    description varchar(255),
    cpt_code varchar(20)
);

CREATE TABLE patient_vaccinations (
    patient_id int NOT NULL,
    vaccine_id int,
    refusal_codeset_id int,
    start_dt datetime,
    injection_amount varchar(10),
    injection_units_type varchar(10),
    completion_status varchar(20)
);

CREATE TABLE vaccine_codes (
    vaccine_id int NOT NULL,
    full_name varchar(255),
    cvx_code varchar(5)
);

CREATE TABLE refusal_codeset_nip002 (
    refusal_codeset_nip002_id int NOT NULL,
    description varchar(100),
    code_value varchar(10)
);

CREATE TABLE patient_orders (
    patient_order_id int NOT NULL,
    patient_id int NOT NULL,
    order_type varchar(50),
    status varchar(20),
    test_dt datetime
);

CREATE TABLE patient_orders_detail (
    patient_order_id int NOT NULL,
    order_id int NOT NULL
);

CREATE TABLE orders (
    order_id int NOT NULL,
    description varchar(255),
    coding_system varchar(10),
    code varchar(20)
);

CREATE TABLE patient_education (
    patient_id int NOT NULL,
    education_id int NOT NULL,
    create_dt datetime
);

CREATE TABLE education (
    education_id int NOT NULL,
    description varchar(255),
    launch_path varchar(255)
);

CREATE TABLE patient_communication (
    patient_id int NOT NULL,
    communication_id int NOT NULL,
    communication_type varchar(10),
    success varchar(1),
    create_dt datetime,
    request_dt datetime,
    business_days int
);

CREATE TABLE patient_transition_of_care (
    patient_id int NOT NULL,
    transition_id int NOT NULL,
    provider_id int,
    transition_type varchar(50),
    transition_status varchar(20),
    sent_electronic varchar(1),
    all_info_present varchar(1),
    transition_dt datetime,
    create_dt datetime
);

-- The framework's audit trail (AuditInsert).
CREATE TABLE audit_log (
    audit_id int NOT NULL PRIMARY KEY,
    screen_id int,
    patient_id int,
    key1 int,
    key2 int,
    description varchar(255),
    detail varchar(255),
    table_name varchar(64),
    action varchar(64),
    action_code varchar(8),
    audit_dt datetime
);
