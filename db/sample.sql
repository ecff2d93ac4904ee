-- A small clinic for starting the Patient Travel Card and checking it by hand. Run after
-- schema.sql; it empties the tables first, so it can be run again. Dates are relative to
-- today, so the sample stays current.
--
-- Patient 1 (Robert Miller):
--   case 1  Personal Injury, visits 1-6 (1 = exam 85 days ago, 2-6 SOAP, 6 = latest, 6 days
--           ago), visits_allowed 8 -> "Visits: 6 / 8 ***"; every kind of row the screen shows.
--   case 2  Sports Injury, visits 7 (exam) and 8 (SOAP); visit_count_start_dt = visit 8's date.
--   case 5  InActive, no visits (left out of the case list).
-- Patient 2 (Emily Carter): case 3, visits 9 (exam) and 10 (SOAP), no structured complaints,
--   a free-text chief_complaint, start_visit_count_at 5.
-- Patient 3 (Scenario Template): case 4, visits 11 and 12, the visits that scenarios 1 and 2 copy.
set client_min_messages = warning;

truncate offices, providers, employees, patient, case_type, cases, workflow, visit_type, visits,
    visits2, soap, soap2, report_bind, treatments, phys_exam_treatments,
    phys_exam_daily_treatments, phys_exam_daily_treatments_detail, diagnostic_codes,
    phys_exam_diagnosis, custom_screens, phys_exam_custom, subluxation_areas,
    phys_exam_subluxation, phys_exam_fixation, image_areas, patient_complaints, image_type,
    patient_images, screens, screen_part, notes, patient_alerts, case_alerts, appointments,
    checked_in, scenario, keys, audit restart identity;

-- Clinic ----------------------------------------------------------------------------------

insert into offices (office_id, name, address1, city, state, zip, phone1) values
    (1, 'Riverside Chiropractic', '250 River Road', 'Springfield', 'IL', '62701', '555-555-0123');

insert into providers (provider_id, first_name, last_name, office_id) values
    (1, 'Anna', 'Keller', 1),
    (2, 'Mark', 'Ortiz', 1);

insert into employees (employee_id, first_name, last_name, provider_id) values
    (1, 'Anna', 'Keller', 1);

insert into workflow (wf_id, description) values
    (1, 'Initial Exam'),
    (2, 'Daily SOAP'),
    (3, 'Re-Exam'),
    (4, 'Extended SOAP');

-- 2 is the default SOAP type and 4 the default exam type of the screen's new visits.
insert into visit_type (visit_type_id, visit_type, description, wf_id) values
    (1, 'SOAP', 'Brief SOAP', 2),
    (2, 'SOAP', 'Daily SOAP', 2),
    (3, 'SOAP', 'Extended SOAP', 4),
    (4, 'Exam', 'Initial Exam', 1),
    (5, 'Exam', 'Re-Exam', 3);

-- picture_path: a file that may not exist; the program then uses its default picture.
insert into case_type (case_type_id, description, picture_path, seq_no) values
    (1, 'Personal Injury', 'images/case_types/personal_injury.bmp', 1),
    (2, 'Workers Compensation', null, 2),
    (3, 'Wellness Care', null, 3),
    (4, 'Sports Injury', null, 4);

insert into treatments (treatment_id, description, treatment_cat_id) values
    (1, 'Chiropractic Adjustment (Diversified)', 1),
    (2, 'Chiropractic Adjustment (Activator)', 1),
    (3, 'Electrical Muscle Stimulation', 2),
    (4, 'Ultrasound', 2),
    (5, 'Hot Pack', 2),
    (6, 'Cold Pack', 2),
    (7, 'Therapeutic Exercise', 3),
    (8, 'Intersegmental Traction', 2),
    (9, 'Soft Tissue Massage', 3);

insert into diagnostic_codes (diagnostic_id, code, description) values
    (1, 'S33.5XXA', 'Sprain of ligaments of lumbar spine, initial encounter'),
    (2, 'S13.4XXA', 'Sprain of ligaments of cervical spine, initial encounter'),
    (3, 'M99.03', 'Segmental and somatic dysfunction of lumbar region'),
    (4, 'M99.01', 'Segmental and somatic dysfunction of cervical region'),
    (5, 'M62.830', 'Muscle spasm of back'),
    (6, 'M25.511', 'Pain in right shoulder'),
    (7, 'G44.209', 'Tension-type headache, unspecified, not intractable'),
    (8, 'M54.2', 'Cervicalgia');

insert into image_type (image_type_id, description, use_default_program) values
    (1, 'X-Ray (BMP)', 'N'),
    (2, 'Photo (JPG)', 'N'),
    (3, 'Report (PDF)', 'Y');

insert into image_areas (image_areas_id, description) values
    (1, 'Neck'),
    (2, 'Upper Back'),
    (3, 'Low Back'),
    (4, 'Shoulder'),
    (5, 'Knee'),
    (6, 'Head'),
    (7, 'Hip');

insert into subluxation_areas (subluxation_area_id, area, default_desc, status, seq_no) values
    (1, 'Occiput', 'AS', 'Active', 1),
    (2, 'C1', 'ASR', 'Active', 2),
    (3, 'C2', 'PR', 'Active', 3),
    (4, 'C3', 'PR', 'Active', 4),
    (5, 'C4', 'PR', 'Active', 5),
    (6, 'C5', 'PRS', 'Active', 6),
    (7, 'C6', 'PLS', 'Active', 7),
    (8, 'C7', 'PL', 'Active', 8),
    (9, 'T1', 'PR', 'Active', 9),
    (10, 'T2', 'PR', 'Active', 10),
    (11, 'T3', 'PL', 'Active', 11),
    (12, 'T4', 'PL', 'Active', 12),
    (13, 'T5', 'PR', 'Active', 13),
    (14, 'T6', 'PR', 'Active', 14),
    (15, 'T7', 'PL', 'Active', 15),
    (16, 'T8', 'PL', 'Active', 16),
    (17, 'T9', 'PR', 'Active', 17),
    (18, 'T10', 'PR', 'Active', 18),
    (19, 'T11', 'PL', 'Active', 19),
    (20, 'T12', 'PL', 'Active', 20),
    (21, 'L1', 'PR', 'Active', 21),
    (22, 'L2', 'PR', 'Active', 22),
    (23, 'L3', 'PL', 'Active', 23),
    (24, 'L4', 'PLI', 'Active', 24),
    (25, 'L5', 'PRI', 'Active', 25),
    (26, 'Sacrum', 'P-R', 'Active', 26),
    (27, 'Pelvis', 'PI-EX', 'Active', 27),
    (28, 'Coccyx', 'AI', 'Inactive', 28);

-- The soap columns the history's Objective cell lists; the names in the code's "not in" list
-- keep the code's spelling (PostgreSQL compares strings case-sensitively).
insert into report_bind (bind_table, bind_column, bind_description) values
    ('SOAP', 'posture', 'Posture'),
    ('SOAP', 'gait', 'Gait'),
    ('SOAP', 'range_of_motion', 'Range of Motion'),
    ('SOAP', 'palpation', 'Palpation'),
    ('SOAP', 'muscle_spasm', 'Muscle Spasm'),
    ('SOAP', 'orthopedic_tests', 'Orthopedic Tests'),
    ('SOAP', 'Plan_Comments', 'Plan Comments'),
    ('SOAP', 'overall_pain', 'Overall Pain'),
    ('SOAP', 'Subjective_Comments', 'Subjective Comments'),
    ('VISITS', 'xray_desc', 'X-Ray Findings');

insert into screens (screen_id, name) values
    (10, 'Initial Exam'),
    (20, 'Daily SOAP'),
    (204, 'Patient Travel Card');

insert into screen_part (screen_part_id, description) values
    (1, 'Exam Notes'),
    (2, 'Daily Notes'),
    (3, 'Phone Call Notes');

insert into custom_screens (screen_id, button_id, category) values
    (10, 1, 'Subjective'),
    (10, 2, 'Objective'),
    (10, 3, 'Assessment'),
    (10, 4, 'Plan'),
    (10, 5, 'Today''s Treatments'),
    (20, 1, 'Subjective'),
    (20, 2, 'Subjective'),
    (20, 3, 'Objective'),
    (20, 4, 'Assessment'),
    (20, 5, 'Plan'),
    (20, 6, 'Today''s Treatments');

-- Patients and cases ---------------------------------------------------------------------------

insert into patient (patient_id, first_name, last_name, birth_dt, eclipse_patient_id,
        external_patient_id, address1, city, state, zip, phone, office_id) values
    (1, 'Robert', 'Miller', '1975-04-12', 5001, 'EXT-1001', '42 Oak Street', 'Springfield', 'IL', '62704', '555-555-0142', 1),
    (2, 'Emily', 'Carter', '1988-09-30', 5002, 'EXT-1002', '7 Elm Court', 'Springfield', 'IL', '62702', '555-555-0177', 1),
    (3, 'Scenario', 'Template', '1980-01-01', null, null, null, null, null, null, null, 1);

insert into cases (case_id, patient_id, case_type_id, provider_id, office_id, status,
        case_description, chief_complaint, contraindications, visits_allowed,
        start_visit_count_at, visit_count_start_dt, accident_description, medical_history,
        medical_history_pre, medical_history_post, default_exam_wf_id, default_soap_wf_id,
        summary_image, create_dt) values
    (1, 1, 1, 1, 1, 'Active',
        'Auto accident - rear-end collision',
        'Low back pain and neck stiffness since the car accident; headaches at the base of the skull.',
        'Osteopenia: no high-velocity thrusts to the thoracic spine.',
        8, null, null,
        'Driver, stopped at a red light, rear-ended by a pickup truck at about 25 mph. Seat belt worn, no airbag deployment, no loss of consciousness. Taken to urgent care the same day; released with muscle relaxants.',
        'Appendectomy 1998. Mild hypertension, controlled with medication.',
        'Prior episode of low back pain in 2015, resolved with chiropractic care.',
        'No new injuries since the accident.',
        null, null,
        convert_to(E'#FF0000 3;60,250 70,262 82,271 95,276\n#0000FF 2;118,52 124,60 131,66 139,70\n100,120 110,125 120,131', 'UTF8'),
        current_date - 86),
    (2, 1, 4, 2, 1, 'Active',
        null,
        'Right shoulder pain after a tennis match.',
        null,
        12, null, current_date - 8,
        null, null, null, null,
        null, 4,
        null, current_date - 26),
    (3, 2, 3, 2, 1, null,
        'Wellness and headache care',
        'Tension headaches three to four times a week, worse after long days at the computer. Tight upper shoulders. No injury.',
        '',
        null, 5, null,
        null,
        'No surgeries. Takes ibuprofen as needed.',
        null, null,
        null, null,
        null, current_date - 31),
    (4, 3, 1, 1, 1, 'Active',
        'Scenario templates',
        null, null, null, null, null, null, null, null, null, null, null, null, current_date - 401),
    (5, 1, 2, 1, 1, 'InActive',
        'Work injury - lifting (closed)',
        'Strained low back lifting boxes at work.',
        null, 10, null, null, null, null, null, null, null, null, null, current_date - 900);

-- Visits -----------------------------------------------------------------------------------------

insert into visits (visit_id, patient_id, case_id, visit_date, visit_type_id, from_kiosk,
        overall_pain, overall_health, management_plan, xray_desc, diagnosis,
        oswestry, neck_disability, roland_morris, pdq, row_version) values
    (1, 1, 1, current_date - 85, 4, '', 8, 4,
        'Phase 1 (acute care): reduce pain and muscle spasm, restore spinal motion. Ice at home 15 minutes three times a day.',
        'Lumbar series (AP/lateral): loss of the lumbar lordosis, mild L5-S1 disc space narrowing. No fracture. Cervical lateral: straightened cervical curve.',
        'Injuries consistent with the reported rear-end collision.',
        46, 38, 14, 95, 1),
    (2, 1, 1, current_date - 70, 2, '', 7, 5, null, null, null, null, null, null, null, 1),
    (3, 1, 1, current_date - 55, 1, '', 6, 5, null, null, null, null, null, null, null, 1),
    (4, 1, 1, current_date - 40, 2, '', 5, 6,
        'Phase 2 (rehabilitative care): core stabilization and cervical strengthening, reduce visit frequency as the home program takes over.',
        null, null,
        30, 24, 9, 60, 1),
    (5, 1, 1, current_date - 20, 2, '', 4, 7, null, null, null, null, null, null, null, 1),
    (6, 1, 1, current_date - 6, 3, '', 3, 8, null, null,
        'Improving: lumbar sprain resolving, cervical stiffness persists on right rotation.',
        18, 14, 5, 35, 1),
    (7, 1, 2, current_date - 25, 4, '', 6, 7, null, null, 'Rotator cuff strain, no instability.', null, null, null, null, 1),
    (8, 1, 2, current_date - 8, 2, '', 4, 8, null, null, null, null, null, null, null, 1),
    (9, 2, 3, current_date - 30, 4, '', 5, 6, 'Posture correction and ergonomic advice; stretching program.', null, null, null, 20, null, 40, 1),
    (10, 2, 3, current_date - 3, 2, '', 3, 7, null, null, null, null, null, null, null, 1),
    (11, 3, 4, current_date - 400, 4, '', null, null,
        'Phase 1 (acute care): reduce pain and spasm, restore lumbar motion.', null,
        'Acute lumbar sprain/strain.', null, null, null, null, 1),
    (12, 3, 4, current_date - 399, 2, '', null, null, null, null,
        'Cervical sprain/strain after a whiplash injury.', null, null, null, null, 1);

insert into visits2 (visit_id, complaints_opening_notes, complaints_notes) values
    (1, 'Patient presents two days after a rear-end collision.', null),
    (4, null, 'Patient notes the headaches now come only after long drives.'),
    (6, null, 'Patient reports sleeping through the night for the first time since the accident.');

insert into soap (visit_id, subjective_comments, posture, gait, range_of_motion, palpation,
        muscle_spasm, orthopedic_tests, assessment_status, assessment_change,
        newconditiontext, exacerbationtext, othertext, plan_comments) values
    (1, 'Pain began the morning after the collision.', 'Antalgic lean to the right', 'Guarded',
        'Lumbar flexion 40 degrees with pain; cervical right rotation 50 degrees', 'Tender L4-S1 and right upper trapezius',
        'Moderate, lumbar paraspinals bilateral', 'Kemp''s positive left; cervical compression negative',
        null, null, null, null, null, 'Initial treatment plan reviewed with the patient.'),
    (2, 'Sore for a day after the first treatments.', 'Slight right lean', 'Normal',
        'Lumbar flexion 50 degrees', 'Tender L4-L5', 'Moderate', null,
        'Same', null, null, null, null, null),
    (3, 'Driving is easier.', null, 'Normal', 'Lumbar flexion 60 degrees', 'Tender L5',
        'Mild', null, 'Improved', 'Slight', null, null, null, null),
    (4, 'Flare-up after lifting groceries on the weekend, settling now.', 'Level shoulders',
        'Normal', 'Lumbar flexion 70 degrees; cervical right rotation 65 degrees', 'Tender L5, right levator scapulae',
        'Mild', 'Kemp''s negative', 'Improved', 'Moderate', null,
        'Low back flare-up after lifting groceries.', null,
        'Progress to phase 2 rehabilitative care; add core stabilization exercises.'),
    (5, 'Only stiff in the mornings.', null, 'Normal', 'Lumbar flexion 80 degrees', null,
        'Minimal', null, 'Improved', 'Moderate',
        'Mild right shoulder strain from tennis (see the sports injury case).', null,
        'Started the home exercise program.', null),
    (6, 'Feels about 70 percent better overall.', 'Level shoulders and pelvis', 'Normal',
        'Full lumbar range; cervical right rotation 70 degrees with end-range stiffness',
        'Mild tenderness right upper trapezius', 'Minimal', 'Kemp''s negative; cervical compression negative',
        'Improved', 'Significant', null, null, null,
        'Reduce to one visit a week; re-exam in four weeks.'),
    (8, 'Shoulder less painful when serving.', null, null, 'Right shoulder abduction 160 degrees',
        'Tender supraspinatus insertion', null, 'Empty can test mildly positive', 'Improved', 'Moderate',
        null, null, null, null),
    (10, 'Two headaches this week instead of four.', 'Forward head posture', 'Normal',
        'Cervical rotation full', 'Tight suboccipitals', 'Mild', null, 'Improved', 'Slight',
        null, null, null, null),
    (11, null, 'Antalgic lean', 'Guarded', 'Lumbar flexion limited with pain', 'Tender lumbar paraspinals',
        'Moderate', 'Kemp''s positive', null, null, null, null, null,
        'Acute care plan reviewed with the patient.'),
    (12, null, 'Forward head posture', 'Normal', 'Cervical rotation limited bilaterally',
        'Tender cervical paraspinals', 'Moderate', 'Cervical compression negative', 'Same', null,
        null, null, null, null);

insert into soap2 (visit_id, objectiveplan, plan_goals, plan_comments) values
    (1, 'Initial Plan', 'Reduce low back pain to 3/10 and restore sitting tolerance to one hour.', 'Re-evaluate after 12 visits.'),
    (4, 'Change Plan', 'Return to the gym without pain; neck pain 2/10 or less.', 'Frequency reduced; home exercise program added.'),
    (5, 'Continue Plan', null, null),
    (6, 'Continue Plan', null, 'Taper care as tolerated.'),
    (11, 'Initial Plan', 'Reduce pain and restore lumbar motion.', null);

-- Treatment plans: "freq_count freq freq_time for freq_duration freq_duration_span",
-- e.g. 3 times per week for 4 weeks.
insert into phys_exam_treatments (visit_id, treatment_id, freq_count, freq, freq_time,
        freq_duration, freq_duration_span, diagnostic_id, purpose) values
    (1, 1, 3, 'times', 'per week', 4, 'weeks', 1, 'Restore segmental motion'),
    (1, 3, 3, 'times', 'per week', 4, 'weeks', 5, 'Reduce muscle spasm'),
    (1, 6, 3, 'times', 'per week', 2, 'weeks', null, 'Reduce inflammation'),
    (4, 1, 2, 'times', 'per week', 6, 'weeks', 3, 'Restore segmental motion'),
    (4, 7, 2, 'times', 'per week', 6, 'weeks', null, 'Core stabilization'),
    (4, 8, 2, 'times', 'per week', 4, 'weeks', 4, 'Improve cervical mobility'),
    (7, 4, 2, 'times', 'per week', 3, 'weeks', 6, 'Reduce inflammation of the rotator cuff'),
    (9, 9, 1, 'time', 'per week', 6, 'weeks', 7, 'Relax the suboccipital muscles'),
    (11, 1, 3, 'times', 'per week', 4, 'weeks', 1, 'Restore segmental motion'),
    (11, 3, 3, 'times', 'per week', 4, 'weeks', 5, 'Reduce muscle spasm');

insert into phys_exam_daily_treatments (visit_id, tolerated, treating_provider_id, notes,
        doctor_notes, create_employee_id, create_dt, row_version) values
    (1, 'Well', 1, 'Ice pack given for home use.', 'Watch the left buttock radiation; refer for MRI if it spreads below the knee.', 1, current_date - 85, 1),
    (2, 'Mild soreness', null, null, null, 1, current_date - 70, 1),
    (3, 'Well', 2, null, null, 1, current_date - 55, 1),
    (4, 'Well', 1, 'Home exercise sheet handed out.', 'Check the core exercises next visit.', 1, current_date - 40, 1),
    (5, 'Well', 1, null, null, 1, current_date - 20, 1),
    (6, 'Well, no soreness', 1, 'Reviewed lifting technique.', 'Discuss an ergonomic workstation setup next visit.', 1, current_date - 6, 1),
    (7, 'Well', 2, null, null, 1, current_date - 25, 1),
    (8, 'Well', 2, null, null, 1, current_date - 8, 1),
    (9, 'Well', 2, null, 'Recheck posture after two weeks.', 1, current_date - 30, 1),
    (10, 'Well', 2, null, null, 1, current_date - 3, 1),
    (11, 'Well', 1, null, null, 1, current_date - 400, 1),
    (12, 'Well', 1, null, null, 1, current_date - 399, 1);

insert into phys_exam_daily_treatments_detail (daily_id, visit_id, treatment_id, area,
        area_location, treatment_details) values
    (1, 1, 1, 'L4', 'Left', null),
    (2, 1, 1, 'L5', '', null),
    (3, 1, 3, 'Lumbar', '', '15 min, interferential 80-150 Hz'),
    (4, 1, 6, 'Lumbar', '', '10 min'),
    (5, 2, 1, 'L4', 'Left', null),
    (6, 2, 3, 'Lumbar', '', '15 min'),
    (7, 3, 2, 'C5', 'Right', null),
    (8, 3, 1, 'L5', '', null),
    (9, 4, 1, 'L5', '', null),
    (10, 4, 1, 'C5', 'Right', null),
    (11, 4, 7, 'Lumbar', 'Bilateral', 'Bird-dog and dead-bug, 2 sets of 10'),
    (12, 5, 1, 'L5', '', null),
    (13, 5, 8, 'Cervical', '', '10 min'),
    (14, 6, 1, 'C5', 'Right', null),
    (15, 6, 1, 'L4', 'Left', null),
    (16, 6, 2, 'T6', '', null),
    (17, 6, 3, 'Lumbar', '', '15 min, interferential 80-150 Hz'),
    (18, 6, 5, 'Cervical', '', '10 min moist heat'),
    (19, 6, 7, 'Lumbar', 'Bilateral', 'Plank progression, 3 x 30 s'),
    (20, 7, 4, 'Shoulder', 'Right', '1 MHz, 1.2 W/cm2, 6 min'),
    (21, 8, 4, 'Shoulder', 'Right', '1 MHz, 1.2 W/cm2, 6 min'),
    (22, 8, 9, 'Shoulder', 'Right', null),
    (23, 9, 9, 'Cervical', '', 'Suboccipital release'),
    (24, 9, 1, 'C1', 'Left', null),
    (25, 10, 1, 'C1', 'Left', null),
    (26, 10, 5, 'Cervical', '', '10 min'),
    (27, 11, 1, 'L5', '', null),
    (28, 11, 3, 'Lumbar', '', '15 min'),
    (29, 12, 1, 'C5', 'Right', null),
    (30, 12, 5, 'Cervical', '', '10 min');

insert into phys_exam_diagnosis (visit_id, diagnostic_id, sequence_no) values
    (1, 1, 1), (1, 2, 2), (1, 3, 3), (1, 4, 4), (1, 5, 5),
    (4, 1, 1), (4, 3, 2), (4, 4, 3), (4, 8, 4),
    (7, 6, 1),
    (9, 7, 1), (9, 8, 2),
    (11, 1, 1), (11, 3, 2), (11, 5, 3),
    (12, 2, 1), (12, 4, 2), (12, 8, 3);

insert into phys_exam_custom (visit_id, screen_id, button_id, phrase) values
    (1, 10, 1, 'Patient was the restrained driver in a rear-end collision.'),
    (1, 10, 2, 'Palpable muscle spasm in the lumbar paraspinals.'),
    (1, 10, 3, 'Prognosis good with compliance to the care plan.'),
    (1, 10, 4, 'Re-examine in four weeks.'),
    (1, 10, 5, 'Patient instructed in ice application.'),
    (4, 20, 1, 'Patient reports the flare-up has settled.'),
    (4, 20, 3, 'Decreased paraspinal hypertonicity L3-L5.'),
    (4, 20, 4, 'Responding well to care.'),
    (4, 20, 5, 'Added core stabilization exercises.'),
    (5, 20, 2, 'No new complaints.'),
    (6, 20, 1, 'Patient reports improvement since the last visit.'),
    (6, 20, 2, 'Sleeping better.'),
    (6, 20, 3, 'Cervical end-range stiffness on right rotation.'),
    (6, 20, 4, 'Progressing as expected.'),
    (6, 20, 5, 'Continue the home stretching program.'),
    (6, 20, 6, 'Spinal adjustment tolerated without incident.'),
    (11, 10, 2, 'Palpable muscle spasm in the lumbar paraspinals.'),
    (12, 20, 1, 'Neck pain since a whiplash injury.');

insert into phys_exam_subluxation (visit_id, subluxation_area_id, description, prior_subluxation) values
    (1, 6, 'PRS', null), (1, 24, 'PLI', null), (1, 25, 'PRI', null), (1, 26, 'P-R', null),
    (4, 6, 'PRS', null), (4, 24, 'PLI', null), (4, 25, 'PRI', 'Y'),
    (5, 24, 'PLI', null), (5, 6, 'PRS', 'Y'),
    (6, 6, 'PRS', null), (6, 24, 'PLI', null), (6, 14, 'PR', null), (6, 25, 'PRI', 'Y'), (6, 26, 'P-R', 'Y'),
    (7, 9, 'PR', null),
    (9, 2, 'ASR', null),
    (10, 2, 'ASR', null),
    (11, 25, 'PRI', null), (11, 26, 'P-R', null),
    (12, 6, 'PRS', null);

insert into phys_exam_fixation (visit_id, fixation_area_id, prior_fixation) values
    (1, 27, null),
    (4, 27, null), (4, 2, null),
    (6, 2, null), (6, 27, 'Y'), (6, 23, null),
    (11, 27, null);

-- Structured complaints of case 1 on visits 1, 3, 5, 6 and of case 2; none for patient 2.
-- complaint_id names one complaint of a case and stays the same at every visit that records it
-- (1 low back, 2 neck, 3 headaches, 4 mid back; 5 the shoulder of case 2; 6, 7 the templates'),
-- so copying a visit's rows keeps their ids.
insert into patient_complaints (complaint_id, patient_id, case_id, visit_id, image_areas_id,
        location, body_side, complaint_text, severity, pain_level, feeling_today,
        assessment_today, symptom_level) values
    (1, 1, 1, 1, 3, 'Lumbar, radiating to the left buttock', '',
        'Constant aching low back pain since the collision, worse with sitting more than 20 minutes and with bending; radiates to the left buttock.',
        'Severe', '8', '', '', 8),
    (2, 1, 1, 1, 1, 'Upper trapezius', 'Right',
        'Neck stiffness and pain on turning the head to the right; worse in the morning.',
        'Moderate to Severe', '7', '', '', 7),
    (3, 1, 1, 1, 6, 'Suboccipital', '',
        'Dull headaches at the base of the skull three to four times a week, lasting a few hours.',
        'Moderate', '5', '', '', 5),
    (1, 1, 1, 3, 3, 'Lumbar, radiating to the left buttock', '',
        'Constant aching low back pain since the collision, worse with sitting more than 20 minutes and with bending; radiates to the left buttock.',
        'Moderate', '6', 'Somewhat better', 'Better', 6),
    (2, 1, 1, 3, 1, 'Upper trapezius', 'Right',
        'Neck stiffness and pain on turning the head to the right; worse in the morning.',
        'Moderate', '5', 'About the same', 'Same', 6),
    (3, 1, 1, 3, 6, 'Suboccipital', '',
        'Dull headaches at the base of the skull three to four times a week, lasting a few hours.',
        'Mild to Moderate', '4', 'Fewer headaches', 'Better', 4),
    (1, 1, 1, 5, 3, 'Lumbar', '',
        'Constant aching low back pain since the collision, worse with sitting more than 20 minutes and with bending; radiates to the left buttock.',
        'Mild to Moderate', '4', 'Better', 'Better', 4),
    (2, 1, 1, 5, 1, 'Upper trapezius', 'Right',
        'Neck stiffness and pain on turning the head to the right; worse in the morning.',
        'Moderate', '5', 'Stiff in the mornings', 'Same', 5),
    (3, 1, 1, 5, 6, 'Suboccipital', '',
        'Dull headaches at the base of the skull three to four times a week, lasting a few hours.',
        'Mild', '2', 'Much better', 'Better', 2),
    (1, 1, 1, 6, 3, 'Lumbar', '',
        'Constant aching low back pain since the collision, worse with sitting more than 20 minutes and with bending; radiates to the left buttock.',
        'Mild', '3', 'Better', 'Better', 3),
    (2, 1, 1, 6, 1, 'Upper trapezius', 'Right',
        'Neck stiffness and pain on turning the head to the right; worse in the morning.',
        'Moderate', '5', '', '', 5),
    (3, 1, 1, 6, 6, 'Suboccipital', '',
        'Dull headaches at the base of the skull, now once or twice a week after long drives.',
        'Moderate', '6', 'Worse after a long drive', 'Worse', 6),
    (4, 1, 1, 6, 2, 'Between the shoulder blades', '',
        'Mid-back tightness and sharp pain on deep breaths since doing yard work four days ago.',
        'Severe', '8', '', '', 8),
    (5, 1, 2, 7, 4, 'Anterior shoulder', 'Right',
        'Sharp pain in the right shoulder when serving or reaching overhead since a tennis match.',
        'Moderate', '6', '', '', 6),
    (5, 1, 2, 8, 4, 'Anterior shoulder', 'Right',
        'Sharp pain in the right shoulder when serving or reaching overhead since a tennis match.',
        'Mild', '3', 'Better', 'Better', 3),
    (6, 3, 4, 11, 3, 'Lumbar', '',
        'Acute low back pain after lifting, worse with bending and sitting.',
        'Severe', '8', '', '', 8),
    (7, 3, 4, 12, 1, 'Cervical', '',
        'Neck pain and stiffness since a whiplash injury.',
        'Moderate', '6', '', '', 6);

-- Image files need not exist: the screen then shows "Can't Load" (paths use backslashes).
insert into patient_images (image_id, patient_id, image_type_id, sequence_no, image_dt,
        image_path, description, display_on_summary, narrative_path, visit_id, row_version) values
    (1, 1, 1, 1, current_date - 84, 'images\patients\1\lumbar_xray.bmp', 'Lumbar X-Ray AP/Lateral', 'Y', null, 1, 1),
    (2, 1, 2, 2, current_date - 85, 'images\patients\1\posture_front.jpg', 'Posture photo - front', 'Y', 'images\patients\1\posture_narrative.txt', null, 1),
    (3, 1, 3, 3, current_date - 60, 'images\patients\1\mri_report.pdf', 'MRI report - lumbar spine', 'Y', null, null, 1),
    (4, 1, 2, 4, current_date - 85, 'images\patients\1\intake_form.jpg', 'Intake form scan', 'N', null, null, 1),
    (5, 2, 2, 1, current_date - 30, 'images\patients\2\posture_side.jpg', 'Posture photo - side', 'Y', null, null, 1);

insert into notes (patient_id, screen_id, screen_part_id, converted_notes, create_dt) values
    (1, 10, 1, 'Initial exam completed. X-rays taken of the lumbar and cervical spine.', current_date - 85 + time '10:15'),
    (1, 20, 2, 'Patient asked about ergonomic chair options for work.', current_date - 40 + time '09:40'),
    (1, 20, 3, 'Called to move Tuesday''s appointment to Thursday.', current_date - 10 + time '14:05'),
    (1, 20, 2, '', current_date - 6 + time '09:20'),
    (2, 10, 1, 'Exam completed; headache diary given to the patient.', current_date - 30 + time '11:00');

-- Alerts -----------------------------------------------------------------------------------------
-- Patient alerts shown when patient 1 is selected: 1, 2, 3, 4 (and 9 in the negative-type list).
-- Not shown: 5 (window in the future), 6 (date in the future), 7 (Inactive), 8 (Visit Started).
insert into patient_alerts (alert_id, patient_id, case_id, alert_type_id, status, show_when,
        occurs, counter, counter_multiple, start_dt, end_dt, description, alert_text) values
    (1, 1, 1, 1, 'Active', 'Patient Selected', 'Next Time', null, null, null, null,
        'Insurance card', 'Ask the patient to bring the updated insurance card.'),
    (2, 1, 1, 1, 'Active', 'Patient Selected', 'Every Time', null, null, null, null,
        'Hearing', 'Patient is hard of hearing in the left ear; speak on the right side.'),
    (3, 1, 1, 1, 'Active', 'Patient Selected', 'After ? Date', null, null, current_date - 7, null,
        'Lien agreement', 'Collect the signed lien agreement from the attorney''s office.'),
    (4, 1, 1, 1, 'Active', 'Patient Selected', 'Between ? Dates', null, null, current_date - 3, current_date + 30,
        'Massage package', 'Offer the seasonal massage package.'),
    (5, 1, 1, 1, 'Active', 'Patient Selected', 'Between ? Dates', null, null, current_date + 10, current_date + 20,
        'Vacation', 'Patient is away on vacation; confirm the next appointment.'),
    (6, 1, 1, 1, 'Active', 'Patient Selected', 'After ? Date', null, null, current_date + 5, null,
        'Re-exam due', 'Re-exam is due: schedule it before the next treatment.'),
    (7, 1, 1, 1, 'Inactive', 'Patient Selected', 'Next Time', null, null, null, null,
        'Old balance', 'Old balance settled.'),
    (8, 1, 1, 1, 'Active', 'Visit Started', 'Every Time', null, null, null, null,
        'Blood pressure', 'Take the blood pressure before the adjustment.'),
    (9, 1, 1, -1, 'Active', 'Patient Selected', 'Every Time', null, null, null, null,
        'Attorney', 'Attorney: Smith and Lee, 555-555-0190. Send visit notes monthly.'),
    (10, 2, 3, 1, 'Active', 'Patient Selected', 'Every Time', null, null, null, null,
        'Latex', 'Latex allergy: use nitrile gloves.');

-- Case alerts for patient 1 (case types 1 and 4): shown 1, 2, 3 (6 visits, every 3rd),
-- 4 (visit numbers 3, 6, 10), 5, 6, 8 (and 9 in the negative-type list); not shown: 7 (every 4th).
insert into case_alerts (alert_id, case_type_id, case_id, alert_type_id, status, show_when,
        occurs, counter, counter_multiple, start_dt, end_dt, description, alert_text) values
    (1, 1, 1, 1, 'Active', 'Patient Selected', 'Next Time', null, null, null, null,
        'Police report', 'Ask the patient for a copy of the police report.'),
    (2, 1, 1, 1, 'Active', 'Patient Selected', 'Every Time', null, null, null, null,
        'PI documentation', 'Personal injury case: document every change in symptoms for the attorney.'),
    (3, 1, 1, 1, 'Active', 'Patient Selected', 'Every ? Visits', 3, null, null, null,
        'Progress report', 'Every third visit: send a progress report to the attorney.'),
    (4, 1, 1, 1, 'Active', 'Patient Selected', 'Every ? Visits', null, '3, 6,10', null, null,
        'Questionnaires', 'Have the patient fill in the Oswestry and Neck Disability questionnaires.'),
    (5, 1, 1, 1, 'Active', 'Patient Selected', 'After ? Date', null, null, current_date - 30, null,
        'Re-exam', 'Re-exam is due for the personal injury case.'),
    (6, 1, 1, 1, 'Active', 'Patient Selected', 'Between ? Dates', null, null, current_date - 10, current_date + 10,
        'Records request', 'Insurance records request pending: copy the latest notes.'),
    (7, 1, 1, 1, 'Active', 'Patient Selected', 'Every ? Visits', 4, null, null, null,
        'Every 4th visit', 'Every fourth visit: review the home exercise program.'),
    (8, 4, 2, 1, 'Active', 'Patient Selected', 'Every Time', null, null, null, null,
        'Shoulder ROM', 'Measure right shoulder range of motion before treatment.'),
    (9, 1, 1, -1, 'Active', 'Patient Selected', 'Every Time', null, null, null, null,
        'Claim number', 'Auto insurance claim 77-4410-2; adjuster Dana Price, 555-555-0166.');

-- Appointments, check-in -------------------------------------------------------------------------
-- Next appointment of patient 1 case 1: in 3 days (the cancelled one in 2 days is skipped).
insert into appointments (appointment_id, patient_id, case_id, start_dt, status_id, visit_id, reason) values
    (1, 1, 1, current_date - 6 + time '09:00', 2, 6, 'Adjustment'),
    (2, 1, 1, current_date + 2 + time '09:00', 3, null, 'Adjustment (cancelled)'),
    (3, 1, 1, current_date + 3 + time '10:30', 1, null, 'Follow-up adjustment'),
    (4, 1, 1, current_date + 10 + time '10:30', 1, null, 'Follow-up adjustment'),
    (5, 1, 2, current_date + 5 + time '16:00', null, null, 'Shoulder re-check'),
    (6, 2, 3, current_date + 7 + time '08:30', 1, null, 'Wellness adjustment'),
    (7, 1, 1, current_date - 20 + time '09:00', 2, 5, 'Adjustment');

insert into checked_in (checked_in_id, patient_id, next_visit_dt1, next_visit_reason1,
        next_visit_dt2, next_visit_reason2, next_visit_dt3, next_visit_reason3) values
    (1, 1, current_date - 6 + time '09:00', 'Adjustment', null, null, null, null),
    (2, 1, current_date + 3 + time '10:30', 'Follow-up adjustment',
        current_date + 10 + time '10:30', 'Follow-up adjustment', null, null),
    (3, 2, current_date + 7 + time '08:30', 'Wellness adjustment', null, null, null, null);

-- Scenarios: template visits of patient 3 ---------------------------------------------------------

insert into scenario (scenario_id, description, visit_id) values
    (1, 'Acute Lumbar Sprain/Strain', 11),
    (2, 'Cervical Sprain/Strain (Whiplash)', 12);

-- Keys: last_key past the highest id in use; GetKey adds one and returns it.
insert into keys (table_name, column_name, last_key)
    select 'visits', 'visit_id', coalesce(max(visit_id), 0) + 1 from visits
    union all select 'patient', 'patient_id', coalesce(max(patient_id), 0) + 1 from patient
    union all select 'cases', 'case_id', coalesce(max(case_id), 0) + 1 from cases
    union all select 'patient_complaints', 'complaint_id', coalesce(max(complaint_id), 0) + 1 from patient_complaints
    union all select 'patient_images', 'image_id', coalesce(max(image_id), 0) + 1 from patient_images
    union all select 'patient_alerts', 'alert_id', coalesce(max(alert_id), 0) + 1 from patient_alerts
    union all select 'case_alerts', 'alert_id', coalesce(max(alert_id), 0) + 1 from case_alerts
    union all select 'appointments', 'appointment_id', coalesce(max(appointment_id), 0) + 1 from appointments
    union all select 'checked_in', 'checked_in_id', coalesce(max(checked_in_id), 0) + 1 from checked_in
    union all select 'phys_exam_daily_treatments_detail', 'daily_id', coalesce(max(daily_id), 0) + 1 from phys_exam_daily_treatments_detail
    union all select 'scenario', 'scenario_id', coalesce(max(scenario_id), 0) + 1 from scenario;

-- Patient 4 (Linda Novak): case 6, no visits yet (SOAP/Exam Today make the first one); an
-- appointment today for the scheduler link.
insert into patient (patient_id, first_name, last_name, birth_dt, office_id) values
    (4, 'Linda', 'Novak', '1969-02-17', 1);
insert into cases (case_id, patient_id, case_type_id, provider_id, office_id, status, case_description, create_dt) values
    (6, 4, 3, 2, 1, 'Active', 'New patient', current_date);
insert into appointments (appointment_id, patient_id, case_id, start_dt, status_id, visit_id, reason) values
    (8, 4, 6, current_date + time '08:00', 1, null, 'New patient exam');
update keys set last_key = (select max(case_id) + 1 from cases) where table_name = 'cases';
update keys set last_key = (select max(patient_id) + 1 from patient) where table_name = 'patient';
update keys set last_key = (select max(appointment_id) + 1 from appointments) where table_name = 'appointments';
