-- Tables of the clinic database that the Patient Travel Card (src/Summary*.vb) and its helpers
-- read or write, for PostgreSQL 15 behind the SQL Server stand-in. Only the columns the code
-- names are here. Re-runnable: every table is dropped first.
-- Unqualified columns in the code's joins must stay unique across the joined tables (for
-- example patient_id and case_id live in visits only, not in soap, visits2 or
-- phys_exam_daily_treatments; wf_id lives in visit_type only).
set client_min_messages = warning;

create schema if not exists dbo;

-- dbo.offsetdate(hours): the local time now moved by the clinic's time offset.
create or replace function dbo.offsetdate(hours int) returns timestamp
    language sql volatile
    as $$ select (localtimestamp + make_interval(hours => hours))::timestamp $$;

-- Clinic, staff ---------------------------------------------------------------------------

drop table if exists offices cascade;
create table offices (
    office_id int primary key,
    name varchar(100),
    address1 varchar(100),
    city varchar(50),
    state varchar(20),
    zip varchar(10),
    phone1 varchar(20)
);

drop table if exists providers cascade;
create table providers (
    provider_id int primary key,
    first_name varchar(50),
    last_name varchar(50),
    office_id int
);

drop table if exists employees cascade;
create table employees (
    employee_id int primary key,
    first_name varchar(50),
    last_name varchar(50),
    provider_id int
);

-- Patients, cases, visits ---------------------------------------------------------------------

drop table if exists patient cascade;
create table patient (
    patient_id int primary key,
    first_name varchar(50),
    last_name varchar(50),
    birth_dt timestamp,
    eclipse_patient_id int,
    external_patient_id varchar(50),
    address1 varchar(100),
    city varchar(50),
    state varchar(20),
    zip varchar(10),
    phone varchar(20),
    office_id int
);

drop table if exists case_type cascade;
create table case_type (
    case_type_id int primary key,
    description varchar(100),
    picture_path varchar(500),
    seq_no int
);

-- summary_image: ink strokes of the Ink stand-in, UTF-8 text, one stroke a line:
-- optional "#RRGGBB width;" then "x,y" points separated by spaces.
drop table if exists cases cascade;
create table cases (
    case_id int primary key,
    patient_id int not null,
    case_type_id int,
    provider_id int,
    office_id int,
    status varchar(20),
    case_description varchar(255),
    chief_complaint text,
    contraindications text,
    visits_allowed int,
    start_visit_count_at int,
    visit_count_start_dt timestamp,
    accident_description text,
    medical_history text,
    medical_history_pre text,
    medical_history_post text,
    default_exam_wf_id int,
    default_soap_wf_id int,
    summary_image bytea,
    create_dt timestamp
);

drop table if exists workflow cascade;
create table workflow (
    wf_id int primary key,
    description varchar(100)
);

-- visit_type: 'Exam' or 'SOAP' (compared case-sensitively by PostgreSQL).
drop table if exists visit_type cascade;
create table visit_type (
    visit_type_id int primary key,
    visit_type varchar(20),
    description varchar(100),
    wf_id int
);

drop table if exists visits cascade;
create table visits (
    visit_id int primary key,
    patient_id int not null,
    case_id int,
    visit_date timestamp,
    visit_type_id int,
    from_kiosk varchar(3),
    overall_pain int,
    overall_health int,
    management_plan text,
    xray_desc text,
    diagnosis text,
    oswestry int,
    neck_disability int,
    roland_morris int,
    pdq int,
    row_version int
);

drop table if exists visits2 cascade;
create table visits2 (
    visit_id int not null,
    complaints_opening_notes text,
    complaints_notes text
);

-- soap: the objective columns (posture .. orthopedic_tests) are the ones report_bind names.
drop table if exists soap cascade;
create table soap (
    visit_id int not null,
    subjective_comments text,
    posture varchar(255),
    gait varchar(255),
    range_of_motion varchar(255),
    palpation varchar(255),
    muscle_spasm varchar(255),
    orthopedic_tests varchar(255),
    assessment_status varchar(50),
    assessment_change varchar(50),
    newconditiontext text,
    exacerbationtext text,
    othertext text,
    plan_comments text
);

drop table if exists soap2 cascade;
create table soap2 (
    visit_id int not null,
    objectiveplan varchar(100),
    plan_goals text,
    plan_comments text
);

drop table if exists report_bind cascade;
create table report_bind (
    bind_table varchar(50),
    bind_column varchar(50),
    bind_description varchar(100)
);

-- Treatments, diagnoses, findings --------------------------------------------------------------

drop table if exists treatments cascade;
create table treatments (
    treatment_id int primary key,
    description varchar(100),
    treatment_cat_id int
);

drop table if exists phys_exam_treatments cascade;
create table phys_exam_treatments (
    visit_id int not null,
    treatment_id int not null,
    freq_count int,
    freq varchar(30),
    freq_time varchar(30),
    freq_duration int,
    freq_duration_span varchar(30),
    diagnostic_id int,
    purpose varchar(255)
);

drop table if exists phys_exam_daily_treatments cascade;
create table phys_exam_daily_treatments (
    visit_id int not null,
    tolerated varchar(255),
    treating_provider_id int,
    notes text,
    doctor_notes text,
    create_employee_id int,
    create_dt timestamp,
    row_version int
);

drop table if exists phys_exam_daily_treatments_detail cascade;
create table phys_exam_daily_treatments_detail (
    daily_id int primary key,
    visit_id int not null,
    treatment_id int not null,
    area varchar(30),
    area_location varchar(30),
    treatment_details varchar(255)
);

drop table if exists diagnostic_codes cascade;
create table diagnostic_codes (
    diagnostic_id int primary key,
    code varchar(20),
    description varchar(255)
);

drop table if exists phys_exam_diagnosis cascade;
create table phys_exam_diagnosis (
    visit_id int not null,
    diagnostic_id int not null,
    sequence_no int
);

-- custom_screens.category: 'Subjective', 'Objective', 'Assessment', 'Plan', 'Today''s Treatments'.
drop table if exists custom_screens cascade;
create table custom_screens (
    screen_id int not null,
    button_id int not null,
    category varchar(50),
    primary key (screen_id, button_id)
);

drop table if exists phys_exam_custom cascade;
create table phys_exam_custom (
    visit_id int not null,
    screen_id int not null,
    button_id int not null,
    phrase text
);

drop table if exists subluxation_areas cascade;
create table subluxation_areas (
    subluxation_area_id int primary key,
    area varchar(30),
    default_desc varchar(50),
    status varchar(20),
    seq_no int
);

-- prior_subluxation / prior_fixation: NULL = found at this visit, 'Y' = carried from before.
drop table if exists phys_exam_subluxation cascade;
create table phys_exam_subluxation (
    visit_id int not null,
    subluxation_area_id int not null,
    description varchar(50),
    prior_subluxation varchar(1)
);

drop table if exists phys_exam_fixation cascade;
create table phys_exam_fixation (
    visit_id int not null,
    fixation_area_id int not null,
    prior_fixation varchar(1)
);

drop table if exists image_areas cascade;
create table image_areas (
    image_areas_id int primary key,
    description varchar(100)
);

-- complaint_id: one complaint of a case, the same at every visit that records it (copying a
-- visit's rows keeps it); severity 'Mild' .. 'Severe', pain_level '0' .. '10', assessment_today
-- 'Better', 'Same', 'Worse' or ''.
drop table if exists patient_complaints cascade;
create table patient_complaints (
    complaint_id int not null,
    patient_id int not null,
    case_id int not null,
    visit_id int not null,
    image_areas_id int,
    location varchar(100),
    body_side varchar(20),
    complaint_text text,
    severity varchar(30),
    pain_level varchar(5),
    feeling_today varchar(100),
    assessment_today varchar(20),
    symptom_level int,
    primary key (visit_id, complaint_id)
);

-- Images, notes -------------------------------------------------------------------------------

drop table if exists image_type cascade;
create table image_type (
    image_type_id int primary key,
    description varchar(100),
    use_default_program varchar(1)
);

drop table if exists patient_images cascade;
create table patient_images (
    image_id int primary key,
    patient_id int not null,
    image_type_id int,
    sequence_no int,
    image_dt timestamp,
    image_path varchar(500),
    description varchar(255),
    display_on_summary varchar(1),
    narrative_path varchar(500),
    visit_id int,
    row_version int
);

drop table if exists screens cascade;
create table screens (
    screen_id int primary key,
    name varchar(100)
);

drop table if exists screen_part cascade;
create table screen_part (
    screen_part_id int primary key,
    description varchar(100)
);

drop table if exists notes cascade;
create table notes (
    patient_id int not null,
    screen_id int,
    screen_part_id int,
    converted_notes text,
    create_dt timestamp
);

-- Alerts, appointments, check-in -----------------------------------------------------------------
-- occurs: 'Next Time', 'Every Time', 'After ? Date', 'Between ? Dates', 'Every ? Visits';
-- show_when: 'Patient Selected' or 'Visit Started'; status: 'Active' or 'Inactive'.

drop table if exists patient_alerts cascade;
create table patient_alerts (
    alert_id int primary key,
    patient_id int not null,
    case_id int,
    alert_type_id int,
    status varchar(20),
    show_when varchar(30),
    occurs varchar(30),
    counter int,
    counter_multiple varchar(100),
    start_dt timestamp,
    end_dt timestamp,
    description varchar(255),
    alert_text text
);

drop table if exists case_alerts cascade;
create table case_alerts (
    alert_id int primary key,
    case_type_id int,
    case_id int,
    alert_type_id int,
    status varchar(20),
    show_when varchar(30),
    occurs varchar(30),
    counter int,
    counter_multiple varchar(100),
    start_dt timestamp,
    end_dt timestamp,
    description varchar(255),
    alert_text text
);

-- appointments.status_id 3 and 4 are cancelled / no-show and never shown as the next one.
drop table if exists appointments cascade;
create table appointments (
    appointment_id int primary key,
    patient_id int not null,
    case_id int,
    start_dt timestamp,
    status_id int,
    visit_id int,
    reason varchar(255)
);

drop table if exists checked_in cascade;
create table checked_in (
    checked_in_id int primary key,
    patient_id int not null,
    next_visit_dt1 timestamp,
    next_visit_reason1 varchar(255),
    next_visit_dt2 timestamp,
    next_visit_reason2 varchar(255),
    next_visit_dt3 timestamp,
    next_visit_reason3 varchar(255)
);

-- Scenarios, keys, audit ----------------------------------------------------------------------

-- scenario.visit_id: a visit of the template patient whose rows are copied.
drop table if exists scenario cascade;
create table scenario (
    scenario_id int primary key,
    description varchar(255),
    visit_id int not null
);

-- keys: GetKey(table, column) adds one to last_key and returns it.
drop table if exists keys cascade;
create table keys (
    table_name varchar(50) not null,
    column_name varchar(50) not null,
    last_key int not null,
    primary key (table_name, column_name)
);

drop table if exists audit cascade;
create table audit (
    audit_id serial primary key,
    audit_type int,
    patient_id int,
    case_id int,
    key_id int,
    description varchar(255),
    detail text,
    table_name varchar(50),
    column_name varchar(50),
    action varchar(1),
    employee_id int,
    audit_dt timestamp
);
