-- db/schema.sql: the database of the office screens, in T-SQL (SQL Server).
-- Run on a fresh database (the start's Initial Catalog) in batches split at GO lines. It holds only the
-- tables and columns that src/ and lib/ read or write, typed as their readers expect; the functions
-- dbo.offsetdate and dbo.GetAge; the codes database's cqm_value_sets table; a trigger that gives a
-- reminder status row its next communication date; and the reference rows the screens need: one
-- settings row each in mu_setup and system_settings, the two ethnicities the code names, and the
-- combo box lists. No patient data.

CREATE DATABASE codes
GO

-- The current date and time moved by @offset hours (the start's time offset setting, gTimeOffset).
CREATE FUNCTION dbo.offsetdate(@offset int) RETURNS datetime AS
BEGIN
    RETURN dateadd(hour, @offset, getdate())
END
GO

-- Age in whole years on @asof of someone born on @birth.
CREATE FUNCTION dbo.GetAge(@birth datetime, @asof datetime) RETURNS int AS
BEGIN
    RETURN datediff(year, @birth, @asof) - CASE WHEN dateadd(year, datediff(year, @birth, @asof), @birth) > @asof THEN 1 ELSE 0 END
END
GO

-- Settings --------------------------------------------------------------------------------------------

-- Folders: ccr_path (CCR/CCD files, QRDA output, mail attachments), direct_attachment_dir (Direct
-- attachments), surveillance_path (health surveillance HL7 files), immunization_path (vaccination HL7 files).
CREATE TABLE mu_setup (
    no_blood_pressure varchar(1) NULL,
    no_height_weight varchar(1) NULL,
    vitals_from_2_years_old varchar(1) NULL,
    cpoe_stage_1_not_alternate varchar(1) NULL,
    health_vault_id varchar(100) NULL,
    ccr_path varchar(255) NULL,
    direct_user varchar(255) NULL,
    direct_password varchar(100) NULL,
    direct_server varchar(255) NULL,
    direct_port int NULL,
    direct_attachment_dir varchar(255) NULL,
    surveillance_path varchar(255) NULL,
    immunization_path varchar(255) NULL
)

CREATE TABLE system_settings (
    mail_server varchar(255) NULL,
    mail_port int NULL,
    mail_username varchar(255) NULL,
    mail_password varchar(100) NULL,
    mail_secure_ssl varchar(10) NULL,
    mail_authenticate varchar(1) NULL,
    mail_receive_username varchar(255) NULL,
    mail_receive_password varchar(100) NULL,
    chirointake_default_existing_patient varchar(1) NULL,
    chirointake_import_demographics varchar(1) NULL
)

CREATE TABLE audit_trail (
    audit_dt datetime NULL,
    employee_id int NULL,
    screen_id int NULL,
    patient_id int NULL,
    case_id int NULL,
    visit_id int NULL,
    description varchar(max) NULL,
    notes varchar(max) NULL,
    table_name varchar(50) NULL,
    action varchar(50) NULL,
    action_type varchar(1) NULL
)

CREATE TABLE combo_box_definitions (
    combo_box_id int PRIMARY KEY,
    query_text varchar(4000) NULL
)

CREATE TABLE combo_box_items (
    combo_box_id int,
    item_value varchar(100),
    item_text varchar(200),
    sort_order int
)

-- The practice ---------------------------------------------------------------------------------------

CREATE TABLE providers (
    provider_id int PRIMARY KEY,
    first_name varchar(50) NULL,
    last_name varchar(50) NULL,
    initial varchar(5) NULL,
    npi varchar(20) NULL,
    upin varchar(20) NULL,
    tax_ein_no varchar(20) NULL,
    waiver_signed varchar(1) NULL,
    rcopia_user_id varchar(50) NULL
)

CREATE TABLE offices (
    office_id int PRIMARY KEY,
    name varchar(100) NULL,
    address1 varchar(100) NULL,
    address2 varchar(100) NULL,
    city varchar(50) NULL,
    state varchar(20) NULL,
    zip varchar(20) NULL,
    phone1 varchar(30) NULL
)

CREATE TABLE employees (
    employee_id int PRIMARY KEY,
    first_name varchar(50) NULL,
    last_name varchar(50) NULL,
    middle_initial varchar(5) NULL
)

CREATE TABLE rooms (
    room_id int PRIMARY KEY,
    room_code varchar(20) NULL
)

CREATE TABLE ethnicity (
    ethnicity_id int PRIMARY KEY,
    description varchar(100) NULL
)

CREATE TABLE language (
    language_id int PRIMARY KEY,
    description varchar(100) NULL,
    iso2_code varchar(10) NULL
)

CREATE TABLE insurance (
    insurance_id int PRIMARY KEY,
    sop_id varchar(10) NULL
)

-- Receivers of public health files and reports (facilities).
CREATE TABLE external_entities (
    facility_id int PRIMARY KEY,
    facility_name varchar(100) NULL,
    facility_code varchar(50) NULL,
    facility_app varchar(100) NULL,
    mail_to varchar(255) NULL,
    ftp_host varchar(255) NULL,
    ftp_user varchar(100) NULL,
    ftp_password varchar(100) NULL,
    ftp_port int NULL,
    ftp_secure_ssl varchar(10) NULL,
    ftp_anonymous varchar(1) NULL,
    ftp_passive varchar(1) NULL,
    ftp_upload_folder varchar(255) NULL,
    ftp_prefix varchar(50) NULL
)

-- Patients, cases and visits --------------------------------------------------------------------------

CREATE TABLE patient (
    patient_id int IDENTITY(1,1) PRIMARY KEY,
    last_name varchar(50) NULL,
    first_name varchar(50) NULL,
    middle_initial varchar(5) NULL,
    nick_name varchar(50) NULL,
    title varchar(20) NULL,
    sex varchar(20) NULL,
    date_of_birth datetime NULL,
    race varchar(100) NULL,
    ethnicity_id int NULL,
    language_id int NULL,
    ssn varchar(20) NULL,
    address_1 varchar(100) NULL,
    address_2 varchar(100) NULL,
    city varchar(50) NULL,
    state varchar(20) NULL,
    zip varchar(20) NULL,
    county_code varchar(20) NULL,
    phone_1 varchar(30) NULL,
    email_address varchar(255) NULL,
    direct_email varchar(255) NULL,
    rep_email_address varchar(255) NULL,
    contact_pref varchar(50) NULL,
    status varchar(20) NULL,
    referral varchar(1) NULL,
    mother_maiden_name varchar(50) NULL,
    mother_given_name varchar(50) NULL,
    protect_info varchar(1) NULL,
    kin_first_name varchar(50) NULL,
    kin_last_name varchar(50) NULL,
    kin_relationship int NULL,
    kin_address varchar(100) NULL,
    kin_city varchar(50) NULL,
    kin_state varchar(20) NULL,
    kin_zip_code varchar(20) NULL,
    kin_area_code varchar(10) NULL,
    kin_local_number varchar(20) NULL
)

CREATE TABLE patient_races (
    patient_id int NOT NULL
)

CREATE TABLE patient_alerts (
    patient_id int NOT NULL
)

CREATE TABLE cases (
    case_id int IDENTITY(1,1) PRIMARY KEY,
    patient_id int NOT NULL,
    provider_id int NULL,
    office_id int NULL,
    insurance_id int NULL,
    create_dt datetime NULL
)

CREATE TABLE visit_type (
    visit_type_id int PRIMARY KEY,
    office_visit varchar(1) NULL
)

CREATE TABLE visits (
    visit_id int IDENTITY(1,1) PRIMARY KEY,
    patient_id int NOT NULL,
    case_id int NULL,
    visit_date datetime NULL,
    visit_type_id int NULL,
    no_known_problems varchar(1) NULL
)

CREATE TABLE checked_in (
    checked_in_id int IDENTITY(1,1) PRIMARY KEY,
    patient_id int NOT NULL,
    room_id int NULL,
    room_location varchar(50) NULL,
    status varchar(20) NULL,
    create_dt datetime NULL,
    create_employee_id int NULL,
    checked_out_dt datetime NULL,
    office_id int NULL
)

CREATE TABLE medicalhistory (
    patient_id int NULL,
    case_id int NOT NULL,
    snomed_ct_id bigint NULL
)

CREATE TABLE phys_exam_daily_treatments (
    visit_id int NOT NULL,
    treating_provider_id int NULL
)

CREATE TABLE diagnostic_codes (
    diagnostic_id int PRIMARY KEY,
    code varchar(20) NULL,
    description varchar(255) NULL,
    category varchar(100) NULL,
    status varchar(20) NULL,
    external_diagnostic_id varchar(50) NULL,
    is_icd10 varchar(1) NULL
)

CREATE TABLE categories (
    category_id int PRIMARY KEY,
    description varchar(100) NULL,
    cat_type varchar(20) NULL,
    sequence_no int NULL
)

CREATE TABLE categories_mapping (
    category_id int NOT NULL,
    mapped_id int NOT NULL,
    cat_type varchar(20) NULL,
    sequence_no int NULL
)

CREATE TABLE phys_exam_diagnosis (
    visit_id int NOT NULL,
    diagnostic_id int NULL,
    snomed_ct_id bigint NULL
)

CREATE TABLE phys_exam_diagnosis_status (
    visit_id int NOT NULL,
    diagnostic_id int NULL,
    snomed_ct_id bigint NULL,
    status varchar(20) NULL
)

CREATE TABLE cpt_codes (
    cpt_code_id int IDENTITY(1,1) PRIMARY KEY,
    cpt_code varchar(20) NULL
)

CREATE TABLE phys_exam_charges (
    visit_id int NOT NULL,
    cpt_code_id int NOT NULL
)

CREATE TABLE phy_exam_vital_men_post (
    visit_id int NOT NULL,
    vital_bp_part1 varchar(10) NULL,
    vital_bp_part2 varchar(10) NULL,
    vital_height_feet varchar(10) NULL,
    vital_height_inches varchar(10) NULL,
    vital_weight varchar(10) NULL,
    vital_bmi_score varchar(10) NULL
)

CREATE TABLE phys_exam_quality_measures (
    visit_id int NOT NULL,
    snomed_visit_type_id bigint NULL,
    imaging_study_code varchar(50) NULL,
    pneumonia_code bigint NULL,
    fall_assessment_today varchar(1) NULL,
    fall_exception_code bigint NULL,
    bed_bound_start_dt datetime NULL,
    bed_bound_end_dt datetime NULL,
    documented_medications varchar(50) NULL,
    med_exception_code bigint NULL,
    bmi_action_code varchar(50) NULL,
    bmi_exception_code varchar(50) NULL,
    foot_exam_visual varchar(50) NULL,
    foot_exam_sensory varchar(50) NULL,
    foot_exam_pulse varchar(50) NULL,
    influenza_code varchar(50) NULL,
    influenza_exclusion_code varchar(50) NULL,
    blood_pressure_exclusion varchar(50) NULL,
    tobacco_intervention_code varchar(50) NULL,
    tobacco_exception_code varchar(50) NULL,
    -- read only by the NQF_ functions of QualityReporting.14 to .18, which nothing calls
    smoker varchar(50) NULL,
    smoking_intervention varchar(1) NULL,
    smoking_discussion varchar(1) NULL,
    vital_bp_part1 varchar(10) NULL,
    vital_bp_part2 varchar(10) NULL,
    vital_bmi_score varchar(10) NULL,
    weight_follow_up varchar(3) NULL,
    weight_exclusion varchar(50) NULL,
    weight_nutrition varchar(3) NULL,
    weight_exercises varchar(3) NULL,
    weight_pregnant varchar(3) NULL,
    child_dtap varchar(3) NULL,
    child_ipv varchar(3) NULL,
    child_mmr varchar(3) NULL,
    child_hib varchar(3) NULL,
    child_hepb varchar(3) NULL,
    child_vzv varchar(3) NULL,
    child_pcv varchar(3) NULL,
    child_hepa varchar(3) NULL,
    child_rv varchar(3) NULL,
    child_flu varchar(3) NULL,
    child_mumps varchar(3) NULL,
    child_measles varchar(3) NULL,
    child_rubella varchar(3) NULL,
    infuenza_vaccination varchar(3) NULL,
    influenza_exclusion varchar(70) NULL,
    influenza_encounter varchar(70) NULL,
    pneumonia_vaccination varchar(3) NULL,
    imaging_study varchar(1) NULL
)

-- The patient's record --------------------------------------------------------------------------------

CREATE TABLE patient_medications (
    patient_id int NOT NULL,
    medication varchar(255) NULL,
    strength_value varchar(20) NULL,
    strength_unit varchar(20) NULL,
    status varchar(20) NULL,
    effective_dt datetime NULL
)

CREATE TABLE patient_medication_allergy (
    patient_id int NOT NULL,
    medication varchar(255) NULL,
    status varchar(20) NULL,
    effective_dt datetime NULL
)

CREATE TABLE patient_prescriptions (
    patient_id int NOT NULL,
    provider varchar(50) NULL,
    created_dt datetime NULL,
    completion_action varchar(50) NULL,
    send_method varchar(50) NULL,
    formulary varchar(1) NULL
)

CREATE TABLE orders (
    order_id int PRIMARY KEY,
    description varchar(255) NULL,
    result_type varchar(1) NULL
)

CREATE TABLE patient_orders (
    patient_order_id int PRIMARY KEY,
    patient_id int NOT NULL,
    order_type varchar(20) NULL,
    status varchar(20) NULL,
    test_dt datetime NULL,
    provider_id int NULL,
    office_id int NULL,
    create_dt datetime NULL
)

CREATE TABLE patient_orders_detail (
    patient_id int NOT NULL,
    patient_order_id int NOT NULL,
    order_id int NOT NULL,
    option_description varchar(255) NULL,
    indication varchar(255) NULL
)

CREATE TABLE patient_lab_results (
    lab_result_id int PRIMARY KEY,
    patient_id int NOT NULL,
    patient_order_id int NULL,
    order_id int NULL,
    test_name varchar(100) NULL,
    test_result_value varchar(50) NULL,
    test_unit_measure varchar(50) NULL,
    numeric_result varchar(1) NULL,
    test_date datetime NULL,
    create_dt datetime NULL
)

CREATE TABLE patient_images (
    patient_id int NOT NULL,
    patient_order_id int NOT NULL,
    order_id int NOT NULL,
    image_path varchar(255) NULL
)

CREATE TABLE patient_communication (
    communication_id int PRIMARY KEY,
    patient_id int NOT NULL,
    communication_type varchar(10) NULL,
    request_dt datetime NULL,
    create_dt datetime NULL,
    business_days int NULL,
    success varchar(1) NULL
)

CREATE TABLE patient_vdt_activity (
    patient_id int NOT NULL
)

CREATE TABLE patient_education (
    patient_id int NOT NULL
)

CREATE TABLE patient_family_history (
    patient_id int NOT NULL
)

CREATE TABLE patient_note_run (
    patient_id int NOT NULL
)

CREATE TABLE patient_transition_of_care (
    transition_id int PRIMARY KEY,
    patient_id int NOT NULL,
    transition_type varchar(50) NULL,
    transition_status varchar(20) NULL,
    provider_id int NULL,
    sent_electronic varchar(1) NULL,
    all_info_present varchar(1) NULL,
    transition_dt datetime NULL,
    create_dt datetime NULL
)

CREATE TABLE patient_care_additional (
    patient_id int NOT NULL,
    care_type varchar(20) NULL,
    start_dt datetime NULL,
    referral_code bigint NULL,
    referral_communication_code bigint NULL,
    referral_received_dt datetime NULL
)

-- Reminders -------------------------------------------------------------------------------------------

-- A rule: freq_count freq_periods ('Days', 'Weeks', 'Months' or 'Years') pass before a patient is due again.
CREATE TABLE clinical_decisions (
    decision_id int PRIMARY KEY,
    name varchar(100) NULL,
    description varchar(1000) NULL,
    rule_type varchar(20) NULL,
    status varchar(20) NULL,
    freq_count int NULL,
    freq_period varchar(10) NULL,
    sex varchar(20) NULL,
    age_condition varchar(30) NULL,
    age_begin int NULL,
    age_end int NULL,
    race varchar(100) NULL,
    ethnicity_id int NULL,
    language_id int NULL,
    from_date datetime NULL,
    to_date datetime NULL,
    include_dates varchar(1) NULL
)

CREATE TABLE clinical_decisions_conditions (
    decision_id int NOT NULL,
    diagnosis_code_id int NOT NULL
)

CREATE TABLE clinical_decisions_medications (
    decision_id int NOT NULL,
    medication varchar(255) NULL
)

CREATE TABLE clinical_decisions_allergy (
    decision_id int NOT NULL,
    medication varchar(255) NULL
)

CREATE TABLE clinical_decisions_laboratory (
    decision_id int NOT NULL,
    test_name varchar(100) NOT NULL,
    measure varchar(2) NULL,
    value varchar(20) NOT NULL,
    and_or varchar(3) NULL
)

CREATE TABLE clinical_decisions_status (
    status_id int PRIMARY KEY,
    decision_id int NOT NULL,
    patient_id int NOT NULL,
    dismissed varchar(1) NULL
)

-- decision_id is the rule, or -1 / -2 for the Meaningful Use Stage 1 / Stage 2 reminders.
CREATE TABLE patient_reminders_status (
    patient_id int NOT NULL,
    decision_id int NOT NULL,
    provider_id int NULL,
    action varchar(20) NULL,
    communicate_by_preference varchar(1) NULL,
    communication_dt datetime NULL,
    next_communication_dt datetime NULL
)
GO

-- A status row that goes in gets its next communication date from its rule's frequency.
CREATE TRIGGER patient_reminders_status_next ON patient_reminders_status AFTER INSERT AS
UPDATE patient_reminders_status
   SET next_communication_dt = (SELECT CASE clinical_decisions.freq_period
                                           WHEN 'Days' THEN dateadd(day, clinical_decisions.freq_count, patient_reminders_status.communication_dt)
                                           WHEN 'Weeks' THEN dateadd(day, 7 * clinical_decisions.freq_count, patient_reminders_status.communication_dt)
                                           WHEN 'Months' THEN dateadd(month, clinical_decisions.freq_count, patient_reminders_status.communication_dt)
                                           WHEN 'Years' THEN dateadd(year, clinical_decisions.freq_count, patient_reminders_status.communication_dt)
                                        END
                                  FROM clinical_decisions
                                 WHERE clinical_decisions.decision_id = patient_reminders_status.decision_id)
 WHERE next_communication_dt IS NULL
GO

-- Messages, candidates and report runs ----------------------------------------------------------------

CREATE TABLE direct_email (
    direct_email_id int PRIMARY KEY,
    in_out varchar(3) NULL,
    from_email varchar(255) NULL,
    to_email varchar(255) NULL,
    subject_email varchar(255) NULL,
    date_email datetime NULL,
    message_email varchar(max) NULL,
    status_email varchar(10) NULL,
    direct_message_id varchar(255) NULL
)

CREATE TABLE downloaded_candidates (
    candidate_id bigint NOT NULL,
    create_dt datetime NULL
)

CREATE TABLE surveillance_reports (
    surveillance_report_id int PRIMARY KEY,
    run_dt datetime NULL,
    description varchar(255) NULL,
    report_filename varchar(255) NULL,
    diagnosis_codes varchar(max) NULL
)

-- VacReportEdit inserts by position: keep this column order.
CREATE TABLE vaccination_reports (
    report_id int PRIMARY KEY,
    run_dt datetime NULL,
    report_filename varchar(255) NULL,
    from_dt datetime NULL,
    to_dt datetime NULL
)

-- Vaccinations ----------------------------------------------------------------------------------------

CREATE TABLE vaccine_codes (
    vaccine_id int PRIMARY KEY,
    short_description varchar(100) NULL,
    cvx_code int NOT NULL,
    uncertain_formulation_cvx int NULL
)

CREATE TABLE vaccine_group_name (
    uncertain_formulation_cvx int NOT NULL,
    description varchar(100) NULL
)

CREATE TABLE body_site (
    body_site_id int PRIMARY KEY,
    code_value varchar(20) NULL,
    description varchar(100) NULL
)

CREATE TABLE route_code_set (
    route_code_set_id int PRIMARY KEY,
    code_value varchar(20) NULL,
    description varchar(100) NULL
)

CREATE TABLE relationship_codeset (
    relationship_codeset_id int PRIMARY KEY,
    code_value varchar(20) NULL,
    description varchar(100) NULL
)

CREATE TABLE financial_class_codeset (
    financial_class_codeset_id int PRIMARY KEY,
    code_value varchar(20) NULL,
    description varchar(100) NULL
)

CREATE TABLE immunization_information_source (
    immunization_information_source_id int PRIMARY KEY,
    code_value varchar(20) NULL,
    description varchar(100) NULL
)

CREATE TABLE refusal_codeset_nip002 (
    refusal_codeset_nip002_id int PRIMARY KEY,
    code_value varchar(20) NULL,
    description varchar(100) NULL
)

CREATE TABLE patient_vaccinations (
    vaccination_id int PRIMARY KEY,
    patient_id int NOT NULL,
    vaccine_id int NOT NULL,
    office_id int NULL,
    employee_id int NULL,
    provider_id int NULL,
    administering_provider_id int NULL,
    start_dt datetime NULL,
    end_dt datetime NULL,
    vaccination_lot varchar(50) NULL,
    injection_amount varchar(20) NULL,
    injection_units varchar(20) NULL,
    injection_units_type varchar(20) NULL,
    injection_site_text int NULL,
    injection_route_text int NULL,
    vaccine_manufacturer varchar(100) NULL,
    vaccine_manufacturer_id varchar(20) NULL,
    substance_expiration_date datetime NULL,
    substance_refusal_reason varchar(100) NULL,
    refusal_codeset_id int NULL,
    completion_status varchar(20) NULL,
    administered_code varchar(20) NULL,
    financial_class int NULL,
    funding_eligibility_category varchar(20) NULL,
    immunization_information_source_id int NULL,
    vaccine_type varchar(50) NULL,
    statement_published_date datetime NULL,
    statement_presentation_date datetime NULL,
    order_control varchar(10) NULL,
    filler_order_number varchar(50) NULL,
    publicity_code varchar(20) NULL,
    publicity_code_effective_date datetime NULL,
    immunization_registry_status varchar(20) NULL,
    immunization_registry_status_effective_date datetime NULL,
    reminder_pref varchar(20) NULL,
    administering_pr_authority varchar(50) NULL,
    ordering_pr_authority varchar(50) NULL,
    entering_pr_authority varchar(50) NULL,
    assigning_authority varchar(50) NULL,
    patient_authority_B varchar(50) NULL,
    historical_record varchar(1) NULL,
    disease_immunity varchar(50) NULL
)

CREATE TABLE VISBarcodes (
    vis_barcodes_id int PRIMARY KEY,
    edition_date datetime NULL
)

CREATE TABLE publication_presented (
    vis_barcodes_id int NOT NULL,
    vaccination_id int NOT NULL,
    vaccine_group_name varchar(100) NULL,
    uncertain_formulation_cvx int NULL,
    date_presented datetime NULL
)

-- Quality measures ------------------------------------------------------------------------------------

CREATE TABLE cqm_qrda1_list (
    cms_id int NOT NULL,
    patient_id int NOT NULL,
    section_type int NOT NULL,
    create_dt datetime NULL
)

CREATE TABLE cqm_sop_codes (
    sop_id varchar(10) PRIMARY KEY,
    description varchar(255) NULL
)

CREATE TABLE cqm_icd_diabetes_map (
    icd_code varchar(20) NOT NULL
)

CREATE TABLE cqm_snomed_diabetes_map (
    snomed_id bigint NOT NULL
)

CREATE TABLE codes.dbo.cqm_value_sets (
    cms_id int NOT NULL,
    value_set_name varchar(200) NULL,
    value_set_oid varchar(100) NULL,
    code varchar(50) NULL,
    code_system varchar(50) NULL,
    description varchar(500) NULL
)
GO

-- Reference rows --------------------------------------------------------------------------------------

INSERT INTO mu_setup (ccr_path) VALUES (NULL)
INSERT INTO system_settings (mail_server) VALUES (NULL)

-- The code maps ethnicity 2 to Hispanic or Latino and every other id to Not Hispanic or Latino.
INSERT INTO ethnicity (ethnicity_id, description) VALUES (1, 'Not Hispanic or Latino')
INSERT INTO ethnicity (ethnicity_id, description) VALUES (2, 'Hispanic or Latino')

-- Combo box lists: a positive id's query gives the value and the text; 0 and negative ids list fixed
-- items. A list whose screen tests for an empty choice starts with a blank entry.
-- 1 referral contacts (ExternalReporting fills its contact boxes itself)
INSERT INTO combo_box_definitions (combo_box_id, query_text) VALUES (1, 'select patient_id, last_name + '', '' + first_name from patient where referral = ''Y'' and email_address is not null order by last_name')
-- 5 providers
INSERT INTO combo_box_definitions (combo_box_id, query_text) VALUES (5, 'select null, '''' union select provider_id, last_name + '', '' + first_name from providers order by 2')
-- 6 offices
INSERT INTO combo_box_definitions (combo_box_id, query_text) VALUES (6, 'select null, '''' union select office_id, name from offices order by 2')
-- 32 medications (GeneratePatientLists matches the text with patient_medications.medication)
INSERT INTO combo_box_definitions (combo_box_id, query_text) VALUES (32, 'select '''', '''' union select medication, medication from patient_medications where medication <> '''' order by 2')
-- 33 lab test names (matched with patient_lab_results.test_name)
INSERT INTO combo_box_definitions (combo_box_id, query_text) VALUES (33, 'select '''', '''' union select test_name, test_name from patient_lab_results where test_name <> '''' order by 2')
-- 34 races (matched with patient.race)
INSERT INTO combo_box_definitions (combo_box_id, query_text) VALUES (34, 'select '''', '''' union select race, race from patient where race <> '''' order by 2')
-- 35 ethnicities (the value is patient.ethnicity_id)
INSERT INTO combo_box_definitions (combo_box_id, query_text) VALUES (35, 'select null, '''' union select ethnicity_id, description from ethnicity order by 2')
-- 36 languages (the value is patient.language_id)
INSERT INTO combo_box_definitions (combo_box_id, query_text) VALUES (36, 'select null, '''' union select language_id, description from language order by 2')
-- 37 facilities (the value is external_entities.facility_id)
INSERT INTO combo_box_definitions (combo_box_id, query_text) VALUES (37, 'select facility_id, facility_name from external_entities order by facility_name')
-- 40 active reminder rules (Reminders reads the text, the rule's name; blank lists every rule)
INSERT INTO combo_box_definitions (combo_box_id, query_text) VALUES (40, 'select null, '''' union select decision_id, name from clinical_decisions where status = ''Active'' and rule_type = ''Reminder'' order by 2')

-- -9 lab result comparisons (the text goes into the SQL between the result and the value)
INSERT INTO combo_box_items (combo_box_id, item_value, item_text, sort_order) VALUES (-9, '=', '=', 1)
INSERT INTO combo_box_items (combo_box_id, item_value, item_text, sort_order) VALUES (-9, '<>', '<>', 2)
INSERT INTO combo_box_items (combo_box_id, item_value, item_text, sort_order) VALUES (-9, '<', '<', 3)
INSERT INTO combo_box_items (combo_box_id, item_value, item_text, sort_order) VALUES (-9, '<=', '<=', 4)
INSERT INTO combo_box_items (combo_box_id, item_value, item_text, sort_order) VALUES (-9, '>', '>', 5)
INSERT INTO combo_box_items (combo_box_id, item_value, item_text, sort_order) VALUES (-9, '>=', '>=', 6)
-- -46 age search types
INSERT INTO combo_box_items (combo_box_id, item_value, item_text, sort_order) VALUES (-46, '', '', 0)
INSERT INTO combo_box_items (combo_box_id, item_value, item_text, sort_order) VALUES (-46, 'Between', 'Between', 1)
INSERT INTO combo_box_items (combo_box_id, item_value, item_text, sort_order) VALUES (-46, 'Greater than or equal to', 'Greater than or equal to', 2)
INSERT INTO combo_box_items (combo_box_id, item_value, item_text, sort_order) VALUES (-46, 'Less than or equal to', 'Less than or equal to', 3)
INSERT INTO combo_box_items (combo_box_id, item_value, item_text, sort_order) VALUES (-46, 'Equal to', 'Equal to', 4)
-- -67 order status (Pending also lists orders with no status or status Active)
INSERT INTO combo_box_items (combo_box_id, item_value, item_text, sort_order) VALUES (-67, '', '', 0)
INSERT INTO combo_box_items (combo_box_id, item_value, item_text, sort_order) VALUES (-67, 'Pending', 'Pending', 1)
INSERT INTO combo_box_items (combo_box_id, item_value, item_text, sort_order) VALUES (-67, 'Completed', 'Completed', 2)
-- -70 Meaningful Use stage: Stage 1 first, so Meaningful Use opens on it; the blank entry last lets Reminders go back to its rules
INSERT INTO combo_box_items (combo_box_id, item_value, item_text, sort_order) VALUES (-70, '', '', 3)
INSERT INTO combo_box_items (combo_box_id, item_value, item_text, sort_order) VALUES (-70, '1', 'Stage 1', 1)
INSERT INTO combo_box_items (combo_box_id, item_value, item_text, sort_order) VALUES (-70, '2', 'Stage 2', 2)
