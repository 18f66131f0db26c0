INSERT INTO rulemst (ruleid, data1, data2) VALUES (12, '1', 'Y');
INSERT INTO codedtl VALUES ('SEX', 'M', 'Male');
GO
