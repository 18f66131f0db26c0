INSERT INTO rulemst (ruleid, data1, data2) VALUES (12, '1', 'Y');
INSERT INTO codedtl VALUES ('SEX', 'M', 'Male');
GO
INSERT INTO codedtl VALUES ('SEX', 'F', 'Female');
INSERT INTO codedtl VALUES ('BLOOD', 'A', 'A positive');
INSERT INTO cd_dcd VALUES (3, 1, 'Mr.');
INSERT INTO codedtl VALUES ('PKG', '1', 'one');
INSERT INTO codedtl VALUES ('PKG', '2', 'two');
INSERT INTO nst_tst_ord_det (req_no, ip_no, chrg_cd, tst_code, req_date, req_time, ord_status) VALUES (70, 500, 8, 81, '2026-12-01 00:00:00', '1900-01-01 09:30:00', 1);
GO
CREATE PROCEDURE PKGTEST_SETDESC @grp varchar(20), @desc varchar(100), @count int OUTPUT, @first varchar(100) OUTPUT
AS
UPDATE codedtl SET codedesc = @desc WHERE grpcode = @grp;
SET @count = (SELECT COUNT(*) FROM codedtl WHERE grpcode = @grp);
SET @first = (SELECT MIN(codedesc) FROM codedtl WHERE grpcode = @grp);
GO
INSERT INTO mainmodule VALUES (5, 'Nursing');
INSERT INTO module VALUES (5, 2, 'Nurse Station', 501);
INSERT INTO module VALUES (5, 3, 'Ward Stock', 502);
INSERT INTO netid (srno, path, tablename) VALUES (501, 'set by the test', 'launch.sh');
INSERT INTO netid (srno, path, tablename) VALUES (502, 'set by the test', 'launch.sh');
INSERT INTO netid (srno, path, tablename) VALUES (6001, 'set by the test', 'hotkey.sh');
INSERT INTO s_userdet VALUES ('nurse1', 5, 2, 1, 1, 0, 1);
INSERT INTO s_userdet VALUES ('nurse1', 5, 3, 0, 0, 0, 0);
INSERT INTO s_userdet VALUES ('ravi', 5, 2, 1, 0, 1, 0);
INSERT INTO str_mst VALUES (3, 'Main Store', 1, 1);
INSERT INTO str_mst VALUES (4, 'Ward Store', 1, 2);
INSERT INTO pharmasecurity VALUES ('nurse1', 3);
INSERT INTO pharmasecurity VALUES ('nurse1', 4);
INSERT INTO usr_det VALUES ('nurse1', 4);
INSERT INTO usr_det VALUES ('admin', 0);
GO
INSERT INTO rulemst (ruleid, data1) VALUES (224, '2024-04-01');
INSERT INTO rulemst (ruleid, data1, detflag) VALUES (56, '2024-04-01', 'Y');
INSERT INTO rulemst (ruleid, data1) VALUES (6288, 'y');
INSERT INTO rulemst (ruleid, data1) VALUES (102, 'N');
INSERT INTO ar_scheme_mst VALUES (11, 10, 101, 2, 1);
INSERT INTO srv_mst_rt VALUES (1, 10, 101, 1, 500, 400, 600, 450, 350, 550, 20, 15);
INSERT INTO srv_mst_rt VALUES (2, 10, 101, 1, 300, 300, 300, 0, 0, 0, 10, 5);
INSERT INTO srv_mst_rt VALUES (1, 10, 102, 1, 0, 0, 0, 0, 0, 0, 0, 0);
INSERT INTO srv_mst_rt VALUES (1, 10, 103, 1, 250, 0, 0, 0, 0, 0, 0, 0);
INSERT INTO srv_cmpnt_amt VALUES (1, 10, 101, 20, 201, 4, 1, 12.5, 10);
INSERT INTO srv_cmpnt VALUES (1, 10, 101, 20, 201, 4);
INSERT INTO ip_ptn_vst VALUES (500, 900, '2024-05-01 10:00:00', 7);
INSERT INTO ip_ptn_vst VALUES (400, 901, '2024-03-01 10:00:00', 7);
INSERT INTO ip_ptn_vst VALUES (600, 902, NULL, 7);
INSERT INTO cd_dcd VALUES (2, 7, 'Ward A');
INSERT INTO ptn_mst1 VALUES (900, 1, 'Rao', 'Anil', 'K');
INSERT INTO ptn_mst1 VALUES (901, 1, 'Das', 'Mira', 'P');
INSERT INTO doc_mst VALUES (1, 1, 'Shah', 'Ravi', 'M');
INSERT INTO athrty_mst VALUES (1, 1, 'Iyer', 'Meena', 'S');
INSERT INTO instal VALUES ('City Hospital', '29ABCDE1234F1Z5', 'dd/MM/yyyy', 'UHID');
INSERT INTO hsp_in_dt VALUES ('2026-12-14 00:00:00', '1');
INSERT INTO errmsg VALUES (100, 13, 'System is locked', 16, 'Lock', 0, 0, 0);
INSERT INTO errmsg VALUES (7, 1, 'Save changes?', 32, 'Confirm', 256, 4, 0);
INSERT INTO errmsg VALUES (7, 2, 'Patient {0} has {1} bills', 64, 'Bills', 0, 0, 0);
INSERT INTO var_def VALUES ('deftester', 3, 7, 8, 1, 'Y', 'N', 'Y');
INSERT INTO CurrencySetupMst VALUES (1, 'Rs', 'Rupees', 'N', 'Paise', 'Y');
INSERT INTO acmaindivs VALUES (1, 'DIV1');
INSERT INTO acmainLocs VALUES (1, 'LOC1');
INSERT INTO netid (srno, path, tablename) VALUES (1051, 'set by the test', 'logo7.png');
INSERT INTO netid (srno, path, tablename) VALUES (1052, 'set by the test', 'logo6.png');
INSERT INTO chrg_mst VALUES (8, 'Laboratory');
INSERT INTO chrg_mst VALUES (9, 'Radiology');
INSERT INTO srv_mst VALUES (8, 82, 'CBC');
INSERT INTO srv_mst VALUES (8, 83, 'ESR');
INSERT INTO nst_tst_ord_det (req_no, ip_no, chrg_cd, tst_code, req_date, req_time, ord_status) VALUES (71, 500, 8, 82, '2026-12-02 00:00:00', '1900-01-01 14:45:00', 1);
INSERT INTO nst_tst_ord_det (req_no, ip_no, chrg_cd, tst_code, req_date, req_time, ord_status) VALUES (71, 500, 8, 83, '2026-12-02 00:00:00', '1900-01-01 14:45:00', 1);
INSERT INTO nst_tst_ord_det (req_no, ip_no, chrg_cd, tst_code, req_date, req_time, ord_status) VALUES (71, 500, 9, 91, '2026-12-02 00:00:00', '1900-01-01 14:45:00', 1);
INSERT INTO bnk_gl VALUES (1, 'State Bank');
GO
INSERT INTO cwfrmsetup VALUES ('1', 1, 1, 5, 2, 'WardForm', 'TextBox', 'txtGone', '', 'CharacterCasing', '2');
INSERT INTO cwfrmsetup VALUES ('1', 1, 1, 5, 2, 'WardForm', 'TextBox', 'txtName', '', 'CharacterCasing', '1');
INSERT INTO CTRL_IMAGING VALUES ('Form', NULL, 'Ivory', 'Maroon', 'Arial', 9, 0);
INSERT INTO CTRL_IMAGING VALUES ('Button', NULL, 'LightBlue', 'Navy', 'Arial', 10, 1);
INSERT INTO CTRL_IMAGING VALUES ('TextBox', '', 'Honeydew', 'Black', 'Arial', 9, 0);
INSERT INTO CTRL_IMAGING VALUES ('Label', NULL, 'Linen', 'Gray', 'Arial', 8, 2);
INSERT INTO CTRL_IMAGING VALUES ('CheckBox', NULL, 'Wheat', 'Black', 'Arial', 9, 0);
INSERT INTO CTRL_IMAGING VALUES ('RadioButton', NULL, 'Khaki', 'Black', 'Arial', 9, 0);
INSERT INTO CTRL_IMAGING VALUES ('ComboBox', NULL, 'Azure', 'Black', 'Arial', 9, 0);
INSERT INTO CTRL_IMAGING VALUES ('GroupBox', NULL, 'Lavender', 'Purple', 'Arial', 9, 1);
INSERT INTO CTRL_IMAGING VALUES ('Button', 'cmdSave', 'Red', 'Red', 'Arial', 20, 0);
GO
