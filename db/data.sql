-- Sample data: one hospital with a lab of each kind, two users, three bills of three patients.
INSERT INTO hospital VALUES ('H1', 'Mes General Hospital', 'ftp://127.0.0.1:2121/', 'labftp', 'labftp', 'http://127.0.0.1:8085/ftpfiles/');
INSERT INTO labparameter VALUES ('H1', 'LAB', 'Y', 'Y', 'Y'), ('H1', 'RAD', 'N', 'N', 'N');
INSERT INTO labtechnician VALUES ('LT01', 'RAJESH KUMAR', 'Y'), ('LT02', 'SUNITHA MENON', 'Y'), ('LT03', 'ANOOP PILLAI', 'Y'), ('LT04', 'RAJAN OLD', 'N');
INSERT INTO users VALUES ('U01', 'LAB ADMIN', 'H1', 'LAB', 'LT01'), ('U02', 'RADIOLOGY CLERK', 'H1', 'RAD', NULL);
INSERT INTO userright VALUES ('U01', 'LR', 'ALLOW_LABTECH_CHANGE'), ('U01', 'LR', 'FORMATFRMPRNT_BEFOREAPRVL'), ('U01', 'LR', 'ALLOW_TO_VIEW_HIDDEN_RESU');
INSERT INTO appsettings VALUES ('IMAGEFILETYPES', 'JPG,JPEG,PNG');
INSERT INTO mandatoryfield VALUES ('LR', 'FORMATTED FORM RESULT ENTRY', 'SRC_RADDOCODE');
INSERT INTO salutation VALUES ('MR', 'Mr.'), ('MRS', 'Mrs'), ('BABY', 'Baby');
INSERT INTO patient VALUES ('P1001', 'MR', 'JOHN MATHEW', 'M', 45, 0, 0), ('P1002', 'MRS', 'MARY JOSEPH', 'F', 32, 0, 0), ('P1003', 'BABY', 'ANU', 'F', 0, 3, 12);
INSERT INTO patientdiagnosis VALUES ('P1001', 'K76.0', 'Fatty liver', '2026-11-02'), ('P1001', 'I10', 'Essential hypertension', '2026-10-15'),
  ('P1002', 'R51', 'Headache', '2026-12-01');
-- P1002 has a storage row with no path (the hospital's is used); P1003's own path wins.
INSERT INTO scannedfilepath VALUES ('P1002', '', '', '', ''),
  ('P1003', 'ftp://127.0.0.1:2121/store2/', 'labftp', 'labftp', 'http://127.0.0.1:8085/ftpfiles/store2/');
INSERT INTO doctor VALUES ('D01', 'DR. ANIL KUMAR', 'Y', 'N', 'H1'), ('D02', 'DR. BEENA THOMAS', 'Y', 'Y', 'H1'), ('D03', 'DR. CHANDRAN NAIR', 'Y', 'Y', 'H1'),
  ('D04', 'DR. DEEPA ANIL', 'N', 'N', 'H1'), ('D05', 'DR. GEORGE VARGHESE', 'Y', 'N', 'H1');
INSERT INTO procategory VALUES ('RAD', 'RADIOLOGY', 'R'), ('LAB', 'LABORATORY', 'L');
INSERT INTO progroup VALUES ('USG', 'RAD', 'ULTRASOUND', 'Y'), ('XRAY', 'RAD', 'X-RAY', 'Y'), ('CT', 'RAD', 'CT SCAN', 'Y'), ('HISTO', 'LAB', 'HISTOPATHOLOGY', 'Y');
INSERT INTO prodescription VALUES ('R01', 'USG ABDOMEN', 'USG', 'Y', 'N', 120), ('R02', 'X-RAY CHEST PA', 'XRAY', 'Y', 'N', 4320),
  ('R03', 'CT BRAIN', 'CT', 'Y', 'N', 0), ('L01', 'BIOPSY', 'HISTO', 'Y', 'R', 0), ('L02', 'FNAC', 'HISTO', 'Y', 'R', 0);
INSERT INTO prohospital SELECT pd_code, 'H1' FROM prodescription;
INSERT INTO interpretation VALUES ('R01', 'H1', 'F', '<p>Kindly correlate clinically.</p>');
INSERT INTO formatedreporttype VALUES ('USG', 'Ultrasound'), ('XRAY', 'X-Ray'), ('CT', 'CT Scan'), ('HISTO', 'Histopathology');
INSERT INTO formatedform (reportname, datatype, pd_code, status, src_htmldata, formateddata, formatedimp, formatedfooter) VALUES
  ('ABDOMEN NORMAL', 'USG', 'R01', 'Y', 'Y', '<p><b>Liver</b>: normal in size and echotexture.</p>', '<p>Normal study.</p>', '<p>Ultrasound footer.</p>'),
  ('ABDOMEN FATTY LIVER', 'USG', 'R01', 'Y', 'N', '{\rtf1\ansi\deff0{\fonttbl{\f0 Arial;}}\f0\fs24 {\b Liver}: enlarged, bright echotexture.\par}',
   '{\rtf1\ansi\deff0{\fonttbl{\f0 Arial;}}\f0\fs24 Grade I fatty liver.\par}', '{\rtf1\ansi\deff0{\fonttbl{\f0 Arial;}}\f0\fs24 Rtf footer.\par}'),
  ('ABDOMEN OLD FORMAT', 'USG', 'R01', 'N', 'Y', '<p>Old.</p>', '', ''),
  ('CHEST PA NORMAL', 'XRAY', 'R02', 'Y', 'Y', '<p>Lung fields are clear.</p>', '<p>No abnormality.</p>', ''),
  ('CT BRAIN PLAIN', 'CT', 'R03', 'Y', 'Y', '<p>No intracranial bleed.</p>', '<p>Normal CT brain.</p>', ''),
  ('BIOPSY REPORT', 'HISTO', 'L01', 'Y', 'Y', '<p>Gross: received a grey white tissue bit.</p>', '<p>Benign.</p>', '<p>Biopsy footer.</p>'),
  ('FNAC REPORT', 'HISTO', 'L02', 'Y', 'N', '{\rtf1\ansi\deff0{\fonttbl{\f0 Arial;}}\f0\fs24 Smears are cellular.\par}', '', '');
INSERT INTO billmast VALUES ('1001', 'BL/26/1001', '2026-12-01 10:30', 'P1001', 'H1', 'I', 'D01', 'D05'),
  ('1002', 'BL/26/1002', '2026-12-02 09:15', 'P1002', 'H1', 'O', 'D05', NULL),
  ('1003', 'BL/26/1003', '2026-12-03 11:45', 'P1003', 'H1', 'O', 'D01', NULL);
-- 1001/1: no result, sample past its duration (red). 1001/2: saved HTML result, past half its duration (yellow). 1001/3: no result.
-- 1002/1: saved RTF result, hidden. 1002/2: verified. 1002/3: blocked. 1003/1: no result.
INSERT INTO testresult (bmc_slno, bmc_cnt, pd_code, tsc_pdcodesub, ou_code, smc_slno, tsc_worklistno, tsc_sampletime, tsc_checked, tsc_panic, tsc_abnormal, tsc_resulthide, tsc_printed, tsc_verified, lt_code) VALUES
  ('1001', 1, 'R01', 'R01', 'RAD', 'S1001', 'W101', now() - interval '3 hours', 'N', 'N', 'N', 'N', 'N', 'N', NULL),
  ('1001', 2, 'R02', 'R02', 'RAD', 'S1002', 'W102', now() - interval '2 days', 'P', 'Y', 'Y', 'N', 'N', 'N', 'LT02'),
  ('1001', 3, 'R03', 'R03', 'RAD', 'S1003', 'W103', now() - interval '10 minutes', 'N', 'N', 'N', 'N', 'N', 'N', NULL),
  ('1002', 1, 'R03', 'R03', 'RAD', 'S2001', 'W201', now() - interval '30 minutes', 'N', 'N', 'N', 'Y', 'N', 'N', 'LT03'),
  ('1002', 2, 'L01', 'L01', 'LAB', 'S2002', 'W202', now() - interval '1 day', 'N', 'N', 'N', 'N', 'N', 'Y', 'LT01'),
  ('1002', 3, 'R02', 'R02', 'RAD', 'S2003', 'W203', now() - interval '1 day', 'N', 'N', 'N', 'N', 'B', 'N', NULL),
  ('1003', 1, 'R01', 'R01', 'RAD', 'S3001', 'W301', now() - interval '1 hour', 'N', 'N', 'N', 'N', 'N', 'N', NULL);
INSERT INTO scanresult (bmc_slno, bmc_cnt, pd_code, tsc_pdcodesub, mh_code, ou_code, formid, src_htmldata, scandata, impression, src_footernote, src_raddocode, pt_no) VALUES
  ('1001', 2, 'R02', 'R02', 'H1', 'RAD', 4, 'Y', '<p>Saved chest findings.</p>', '<p>Saved chest impression.</p>', '<p>Saved chest footer.</p>', 'D02', 'P1001'),
  ('1002', 1, 'R03', 'R03', 'H1', 'RAD', 5, 'N', '{\rtf1\ansi\deff0{\fonttbl{\f0 Arial;}}\f0\fs24 {\b Saved} CT findings.\par}',
   '{\rtf1\ansi\deff0{\fonttbl{\f0 Arial;}}\f0\fs24 Saved CT impression.\par}', '<p>Saved CT footer.</p>', NULL, 'P1002'),
  ('1002', 2, 'L01', 'L01', 'H1', 'LAB', 6, 'Y', '<p>Verified biopsy findings.</p>', '<p>Benign.</p>', '', 'D03', 'P1002'),
  ('1002', 3, 'R02', 'R02', 'H1', 'RAD', 4, 'Y', '<p>Blocked chest findings.</p>', '', '', NULL, 'P1002');
