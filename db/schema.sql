-- Tables of the formatted result entry screen (PostgreSQL). Flags are one-letter codes, never NULL.
CREATE TABLE hospital (
  mh_code varchar(10) PRIMARY KEY, mhc_name varchar(100) NOT NULL,
  ftpimagepath varchar(200) NOT NULL DEFAULT '', ftpusername varchar(50) NOT NULL DEFAULT '',
  ftppassword varchar(50) NOT NULL DEFAULT '', webimagepath varchar(200) NOT NULL DEFAULT '');
CREATE TABLE labparameter (
  mh_code varchar(10) REFERENCES hospital, ou_code varchar(10),
  worklistrequired varchar(1) NOT NULL DEFAULT 'N', screquired varchar(1) NOT NULL DEFAULT 'Y',
  formattedformpathologist varchar(1) NOT NULL DEFAULT 'N', PRIMARY KEY (mh_code, ou_code));
CREATE TABLE labtechnician (lt_code varchar(10) PRIMARY KEY, ltc_desc varchar(100) NOT NULL, ltc_status varchar(1) NOT NULL DEFAULT 'Y');
CREATE TABLE users (
  us_code varchar(10) PRIMARY KEY, usc_name varchar(100) NOT NULL, mh_code varchar(10) NOT NULL REFERENCES hospital,
  ou_code varchar(10) NOT NULL, lt_code varchar(10) REFERENCES labtechnician);
CREATE TABLE userright (us_code varchar(10) REFERENCES users, mo_code varchar(5), cmenu_uniqueid varchar(50), PRIMARY KEY (us_code, mo_code, cmenu_uniqueid));
CREATE TABLE appsettings (ap_key varchar(50) PRIMARY KEY, ap_value varchar(500) NOT NULL);
CREATE TABLE mandatoryfield (mo_code varchar(5), mdc_screen varchar(100), mdc_field varchar(50), PRIMARY KEY (mo_code, mdc_screen, mdc_field));
CREATE TABLE salutation (sa_code varchar(5) PRIMARY KEY, sac_alias varchar(10) NOT NULL);
CREATE TABLE patient (
  pt_no varchar(20) PRIMARY KEY, sa_code varchar(5) REFERENCES salutation, ptc_name varchar(100) NOT NULL,
  ptc_sex varchar(1) NOT NULL, ptn_yearage int NOT NULL DEFAULT 0, ptn_monthage int NOT NULL DEFAULT 0, ptn_dayage int NOT NULL DEFAULT 0);
CREATE TABLE patientdiagnosis (pt_no varchar(20) REFERENCES patient, dg_code varchar(10), dgc_desc varchar(200) NOT NULL, dgd_date date NOT NULL);
CREATE TABLE scannedfilepath (
  pt_no varchar(20) PRIMARY KEY REFERENCES patient, sfc_ftppath varchar(200), sfc_ftppathusname varchar(50),
  sfc_ftppathpwd varchar(50), sfc_httppath varchar(200));
CREATE TABLE doctor (
  do_code varchar(10) PRIMARY KEY, doc_name varchar(100) NOT NULL, doc_active varchar(1) NOT NULL DEFAULT 'Y',
  doc_pathologist varchar(1) NOT NULL DEFAULT 'N', mh_code varchar(10) NOT NULL REFERENCES hospital);
CREATE TABLE procategory (pc_code varchar(10) PRIMARY KEY, pcc_desc varchar(100) NOT NULL, pcc_type varchar(1) NOT NULL);
CREATE TABLE progroup (pg_code varchar(10) PRIMARY KEY, pc_code varchar(10) NOT NULL REFERENCES procategory, pgc_desc varchar(100) NOT NULL, pgc_status varchar(1) NOT NULL DEFAULT 'Y');
-- pdc_reptype R: a test whose result is a formatted report; pdn_duration: minutes from sample to result.
CREATE TABLE prodescription (
  pd_code varchar(10) PRIMARY KEY, pdc_desc varchar(100) NOT NULL, pg_code varchar(10) NOT NULL REFERENCES progroup,
  pdc_status varchar(1) NOT NULL DEFAULT 'Y', pdc_reptype varchar(1) NOT NULL DEFAULT 'N', pdn_duration int NOT NULL DEFAULT 0);
CREATE TABLE prohospital (pd_code varchar(10) REFERENCES prodescription, mh_code varchar(10) REFERENCES hospital, PRIMARY KEY (pd_code, mh_code));
CREATE VIEW vw_prodescription AS SELECT pd_code, mh_code FROM prohospital;
-- Default interpretations of a test; int_type F: footer note.
CREATE TABLE interpretation (pd_code varchar(10) REFERENCES prodescription, mh_code varchar(10), int_type varchar(1), int_text text NOT NULL, PRIMARY KEY (pd_code, mh_code, int_type));
CREATE TABLE formatedreporttype (datatype varchar(10) PRIMARY KEY, description varchar(100) NOT NULL);
-- Report templates; src_htmldata N: the texts are RTF.
CREATE TABLE formatedform (
  formid serial PRIMARY KEY, reportname varchar(100) NOT NULL, datatype varchar(10) NOT NULL REFERENCES formatedreporttype,
  pd_code varchar(10) NOT NULL REFERENCES prodescription, status varchar(1) NOT NULL DEFAULT 'Y', src_htmldata varchar(1) NOT NULL DEFAULT 'Y',
  formateddata text, formatedimp text, formatedfooter text);
CREATE TABLE billmast (
  bmc_slno varchar(20) PRIMARY KEY, bm_no varchar(20) NOT NULL, bmd_date timestamp NOT NULL, pt_no varchar(20) NOT NULL REFERENCES patient,
  mh_code varchar(10) NOT NULL REFERENCES hospital, bmc_ipop varchar(1) DEFAULT 'O',
  do_code varchar(10) REFERENCES doctor, bmc_docode varchar(10) REFERENCES doctor);
-- One test of a bill line. tsc_checked P: provisional; tsc_printed B: blocked; tsc_verified Y: verified.
CREATE TABLE testresult (
  bmc_slno varchar(20) REFERENCES billmast, bmc_cnt int, pd_code varchar(10) REFERENCES prodescription, tsc_pdcodesub varchar(10),
  ou_code varchar(10) NOT NULL, pdc_testreptype varchar(1) NOT NULL DEFAULT 'R', smc_slno varchar(20), tsc_worklistno varchar(20),
  tsc_sampletime timestamp, tsc_checked varchar(1) NOT NULL DEFAULT 'N', tsc_provusercode varchar(10),
  tsc_panic varchar(1) NOT NULL DEFAULT 'N', tsc_abnormal varchar(1) NOT NULL DEFAULT 'N', tsc_resulthide varchar(1) NOT NULL DEFAULT 'N',
  tsc_printed varchar(1) NOT NULL DEFAULT 'N', tsc_verified varchar(1) NOT NULL DEFAULT 'N', lt_code varchar(10) REFERENCES labtechnician,
  PRIMARY KEY (bmc_slno, bmc_cnt, pd_code, tsc_pdcodesub));
-- The formatted result of a test; src_htmldata N: scandata and impression are RTF.
CREATE TABLE scanresult (
  scan_no serial PRIMARY KEY, bmc_slno varchar(20), bmc_cnt int, pd_code varchar(10), tsc_pdcodesub varchar(10),
  mh_code varchar(10) NOT NULL, ou_code varchar(10), formid int REFERENCES formatedform, src_htmldata varchar(1) NOT NULL DEFAULT 'Y',
  scandata text, impression text, src_footernote text, src_raddocode varchar(10) REFERENCES doctor,
  pt_no varchar(20), ptc_ptname varchar(100), ptc_sex varchar(1), ptn_dayage int, ptn_monthage int, ptn_yearage int,
  refdo_code varchar(10), sa_code varchar(5), src_usercode varchar(10), src_date timestamp NOT NULL DEFAULT now(),
  UNIQUE (bmc_slno, bmc_cnt, pd_code, tsc_pdcodesub),
  FOREIGN KEY (bmc_slno, bmc_cnt, pd_code, tsc_pdcodesub) REFERENCES testresult);
CREATE TABLE radiologyattachment (
  rac_slno serial PRIMARY KEY, pt_no varchar(20) NOT NULL, pd_code varchar(10) NOT NULL, bmc_slno varchar(20) NOT NULL,
  mo_code varchar(5) NOT NULL, rac_filename varchar(200) NOT NULL, rac_date timestamp NOT NULL DEFAULT now());
