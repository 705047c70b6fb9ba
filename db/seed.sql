-- Demo data for the IP Diagnosis screen (see README.md for what each admission shows).
INSERT INTO doctors VALUES
  ('D001', 'Dr. Anil Kumar', true,  false, false, 'N'),
  ('D002', 'Dr. Sara Thomas', false, true, false, 'Y');

INSERT INTO user_menu VALUES
  ('H01', 'ADMIN',   'EMR', 'S', 'PREVICDDELETE'),
  ('H01', 'DOCTOR1', 'EMR', 'S', 'PRINTSUMMARY');

INSERT INTO icd_master VALUES
  ('I10',   '10', 'Essential (primary) hypertension', 'CIRC'),
  ('I21.9', '10', 'Acute myocardial infarction, unspecified', 'CIRC'),
  ('I50.9', '10', 'Heart failure, unspecified', 'CIRC'),
  ('E11.9', '10', 'Type 2 diabetes mellitus without complications', 'ENDO'),
  ('E78.5', '10', 'Hyperlipidaemia, unspecified', 'ENDO'),
  ('J18.9', '10', 'Pneumonia, unspecified', 'RESP'),
  ('J44.1', '10', 'Chronic obstructive pulmonary disease with acute exacerbation', 'RESP'),
  ('J45.9', '10', 'Asthma, unspecified', 'RESP'),
  ('N39.0', '10', 'Urinary tract infection, site not specified', 'GENU'),
  ('N18.3', '10', 'Chronic kidney disease, stage 3', 'GENU'),
  ('A09',   '10', 'Gastroenteritis and colitis of unspecified origin', 'INFE'),
  ('K29.7', '10', 'Gastritis, unspecified', 'DIGE'),
  ('R50.9', '10', 'Fever, unspecified', 'SYMP'),
  ('F10.2', '10', 'Mental and behavioural disorders due to use of alcohol: dependence syndrome', 'MENT');

INSERT INTO doctor_favourite_icd VALUES
  ('D001', 'I10'), ('D001', 'E11.9'), ('D001', 'J18.9'), ('D001', 'N39.0'),
  ('D002', 'J18.9'), ('D002', 'J44.1');

INSERT INTO ip_admission VALUES
  ('IP1990', 'PT1001', '2026-06-05', '2026-06-10', 'INS01'),
  ('IP2001', 'PT1001', '2026-12-01', NULL, 'INS01'),
  ('IP2002', 'PT1002', '2026-12-05', NULL, 'INS01'),
  ('IP2003', 'PT1003', '2026-11-01', '2026-11-08', NULL);

INSERT INTO insurer_excluded_icd VALUES ('INS01', 'F10.2');

INSERT INTO consultation VALUES
  (1, 'IP', 'PT1001', 'IP1990', 'D001', '2026-06-05', '1', '1', 'Poorly controlled BP on admission', 'ADMIN'),
  (2, 'IP', 'PT1001', 'IP2001', 'D002', '2026-12-01', '1', '1', 'Cough and fever for 3 days', 'ADMIN'),
  (3, 'OP', 'PT1002', 'OP3001', 'D001', '2026-10-01', '1', '1', NULL, 'ADMIN'),
  (4, 'OP', 'PT1002', 'OP3002', 'D001', '2026-11-15', '1', '1', 'Wheeze on exertion', 'ADMIN'),
  (5, 'OP', 'PT1002', 'OP2950', 'D002', '2026-09-20', '1', '1', 'Seasonal allergic rhinitis', 'ADMIN');
SELECT setval('consultation_opn_key_seq', 100);

INSERT INTO consultation_icd VALUES
  (1, 'I10',   '10', 1, 2, 'CIRC', 'ADMIN'),
  (1, 'E11.9', '10', 2, 2, 'ENDO', 'ADMIN'),
  (2, 'J18.9', '10', 1, 1, 'RESP', 'ADMIN'),
  (3, 'A09',   '10', 1, 2, 'INFE', 'ADMIN'),
  (4, 'J45.9', '10', 1, 2, 'RESP', 'ADMIN'),
  (4, 'R50.9', '10', 2, 1, 'SYMP', 'ADMIN');
