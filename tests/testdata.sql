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
