INSERT INTO rulemst (ruleid, data1, data2) VALUES (12, '1', 'Y');
INSERT INTO srv_mst_rt (scheme_cd, chrg_cd, srv_cd, ptn_cls_cd, std_rt_1, min_std_rt_1, max_std_rt_1) VALUES (1, 10, 101, 1, 1250.50, 1000, 1500);
INSERT INTO CurrencySetupMst VALUES (1, 'Rs', 'Rupees', 'N', 'Paise', 'Y');
GO
