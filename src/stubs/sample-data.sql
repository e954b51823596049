-- Stand-in for the hospital's own data: two users of one outlet (and one of a second hospital), doctors and radiologists,
-- radiology groups, categories and procedures, and bills of today (and one of yesterday) in each report state.
INSERT INTO users VALUES ('ADMIN', 'ADMINISTRATOR', 'H1', 'O1'), ('RAD2', 'SECOND USER', 'H1', 'O1'), ('CLINIC', 'CLINIC USER', 'H2', 'O2');
INSERT INTO usermenu VALUES ('H1', 'ADMIN', 'RD', 'MODIFY_AFTER_VERIFCATION');
INSERT INTO radiologyparameter VALUES ('H1', 'O1', 'Y'), ('H2', 'O2', 'N');
INSERT INTO hospitalsettings VALUES ('H1', 'http://localhost/pacs/viewer?PatientID=', 'Format-1', 'pacs', 'pacs'),
  ('H2', 'http://localhost/pacs/open?', 'Format-4', 'clinic', 'secret');
INSERT INTO doctor VALUES ('D1', 'DR. ANIL MENON', 'Y', 'H1'), ('D2', 'DR. BEENA THOMAS', 'Y', 'H1'), ('D3', 'DR. RETIRED DOCTOR', 'N', 'H1'), ('D4', 'DR. JOSE D''SOUZA', 'Y', 'H1'),
  ('R1', 'DR. RAVI SHANKAR', 'Y', 'H1'), ('R2', 'DR. SARA JOHN', 'Y', 'H1'), ('R3', 'DR. OTHER RADIOLOGIST', 'Y', 'H1');
INSERT INTO userradiolink VALUES ('ADMIN', 'R1'), ('ADMIN', 'R2'), ('RAD2', 'R3');
INSERT INTO progroup VALUES ('G1', 'CT SCAN', 'R'), ('G2', 'ULTRASOUND', 'R'), ('G3', 'X-RAY', 'R'), ('G9', 'HAEMATOLOGY', 'L');
INSERT INTO userprogroup VALUES ('ADMIN', 'G1'), ('ADMIN', 'G2'), ('ADMIN', 'G3'), ('RAD2', 'G3');
INSERT INTO procategory VALUES ('C1', 'ROUTINE', 'R', 'Y'), ('C2', 'EMERGENCY', 'R', 'Y'), ('C9', 'LAB ROUTINE', 'L', 'Y');
INSERT INTO prodescription VALUES ('P1', 'CT CHEST', 'G1', 'C1'), ('P2', 'CT ABDOMEN', 'G1', 'C1'), ('P3', 'USG ABDOMEN', 'G2', 'C2'),
  ('P4', 'X-RAY CHEST PA', 'G3', 'C1'), ('P5', 'X-RAY KNEE AP', 'G3', 'C2'), ('P9', 'COMPLETE BLOOD COUNT', 'G9', 'C9');
INSERT INTO billmast VALUES
  ('1', '000101', '0000000101', 'ARUN KUMAR', 'M', '45Y', 'MG ROAD', '9847000101', 'CA', 'D1', 'H1', 'O1'),
  ('2', '000102', '0000000102', 'BINDU MATHEW', 'F', '32Y', 'PARK STREET', '9847000102', 'CR', 'D2', 'H1', 'O1'),
  ('3', '000103', '0000000123', 'CHACKO VARGHESE', 'M', '60Y', 'MG ROAD', '9847000103', 'CA', 'D1', 'H1', 'O1'),
  ('4', '000104', '0000000104', 'DEVI NAIR', 'F', '28Y', 'HILL VIEW', '9847000104', 'CA', 'D2', 'H1', 'O1'),
  ('5', '000090', '0000000090', 'ELIAS JOSEPH', 'M', '51Y', 'BEACH ROAD', '9847000090', 'CA', 'D1', 'H1', 'O1'),
  ('6', '000105', '0000000105', 'FATHIMA RAHIM', 'F', '40Y', 'MG ROAD', '9847000105', 'CA', 'D1', 'H1', 'O1'),
  ('7', '000201', '0000000201', 'GEORGE PAUL', 'M', '70Y', 'RIVER SIDE', '9847000201', 'CA', NULL, 'H2', 'O2'),
  ('8', '000202', '0000000202', 'HANNA ISSAC', 'F', '35Y', 'RIVER SIDE', '9847000202', 'CA', NULL, 'H2', 'O2');
INSERT INTO billdetl VALUES
  ('1', '1', 'P1', CURRENT_DATE, 'RO101', 'N', NULL, NULL, 'N', 'L1', 'Cough for two weeks', NULL),
  ('1', '2', 'P2', CURRENT_DATE, 'RO102', 'Y', 'N', NULL, 'N', 'L1', NULL, 'With contrast'),
  ('2', '1', 'P3', CURRENT_DATE, 'RO103', 'Y', 'R', NULL, 'N', NULL, NULL, NULL),
  ('3', '1', 'P4', CURRENT_DATE, 'RO104', 'Y', 'R', 'H', 'Y', NULL, NULL, NULL),
  ('4', '1', 'P5', CURRENT_DATE, 'RO105', 'Y', 'R', NULL, 'N', NULL, NULL, NULL),
  ('5', '1', 'P4', CURRENT_DATE - 1, 'RO090', 'Y', 'R', NULL, 'N', NULL, NULL, NULL),
  ('6', '1', 'P9', CURRENT_DATE, NULL, 'N', NULL, NULL, 'N', NULL, NULL, NULL),
  ('7', '1', 'P4', CURRENT_DATE, NULL, 'N', NULL, NULL, 'N', NULL, NULL, NULL),
  ('8', '1', 'P9', CURRENT_DATE, NULL, 'N', NULL, NULL, 'N', NULL, NULL, NULL);
INSERT INTO scanresult VALUES
  ('2', '1', 'P3', 'S103', 'Y', 'N', 'N', NULL, now(), 'Liver normal in size and echotexture.', 'N', 'R', NULL, NULL, NULL),
  ('3', '1', 'P4', 'S104', 'Y', 'Y', 'Y', 'ADMIN', now(), 'No active lung lesion. Heart size normal.', 'Y', 'R', 'PATIENT', now(), NULL),
  ('4', '1', 'P5', 'S105', 'Y', 'P', 'N', NULL, now(), 'Mild degenerative changes of the knee.', 'N', 'R', NULL, NULL, NULL);
INSERT INTO assignstudy VALUES ('3', '1', 'P4', 'R1', 'D1');
INSERT INTO tagradiology (bmc_slno, bmc_cnt, pd_code, trc_name, trn_maintrno, us_code) VALUES ('3', '1', 'P4', 'FOLLOWUP', 0, 'ADMIN');
