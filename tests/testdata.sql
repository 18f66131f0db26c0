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
INSERT INTO str_mst VALUES (3, 'Main Store', 1, 1);
INSERT INTO str_mst VALUES (4, 'Ward Store', 1, 2);
INSERT INTO pharmasecurity VALUES ('nurse1', 3);
INSERT INTO pharmasecurity VALUES ('nurse1', 4);
INSERT INTO usr_det VALUES ('nurse1', 4);
INSERT INTO usr_det VALUES ('admin', 0);
GO
