-- The database CommonModule reads: every table and stored procedure its SQL names.
CREATE TABLE rulemst (ruleid int NOT NULL PRIMARY KEY, data1 varchar(100) NULL, data2 varchar(100) NULL, detflag char(1) NULL);
CREATE TABLE mainmodule (modcd int NOT NULL PRIMARY KEY, modname varchar(100) NULL);
CREATE TABLE module (modcd int NOT NULL, submodcd int NOT NULL, submodname varchar(100) NULL, netid int NULL, PRIMARY KEY (modcd, submodcd));
CREATE TABLE netid (srno int NOT NULL PRIMARY KEY, path varchar(255) NULL, tablename varchar(255) NULL, Defpath varchar(255) NULL);
CREATE TABLE s_userdet (userid varchar(30) NOT NULL, modcd int NOT NULL, submodcd int NOT NULL, [access] bit NULL, [save] bit NULL, [delete] bit NULL, [print] bit NULL, PRIMARY KEY (userid, modcd, submodcd));
CREATE TABLE instal (hsp_lng_nm varchar(100) NULL, HspGSTRegNo varchar(20) NULL, DateFormat varchar(20) NULL, disp_ptn_no varchar(20) NULL);
CREATE TABLE errmsg (mod_no int NOT NULL, srno int NOT NULL, msg varchar(255) NULL, icon int NULL, title varchar(100) NULL, vbdefaultbutton int NULL, vbyesno int NULL, seconds int NULL, PRIMARY KEY (mod_no, srno));
CREATE TABLE errorlog (OnDate datetime NULL, CompName varchar(100) NULL, NetID int NULL, ModCd int NULL, ModDcd varchar(100) NULL, SubModCd int NULL, SubModDcd varchar(100) NULL, UsrID varchar(30) NULL, ErrDcd varchar(4000) NULL);
CREATE TABLE codedtl (grpcode varchar(20) NOT NULL, code varchar(20) NOT NULL, codedesc varchar(100) NULL, PRIMARY KEY (grpcode, code));
CREATE TABLE cd_dcd (typ int NOT NULL, cd int NOT NULL, dcd varchar(100) NULL, PRIMARY KEY (typ, cd));
CREATE TABLE hsp_in_dt (rev_dt datetime NULL, sys_lck char(1) NULL);
CREATE TABLE helpid (helpid int NOT NULL, filename varchar(255) NULL, modulename varchar(255) NULL);
CREATE TABLE ar_scheme_mst (ar_cd int NOT NULL, chrg_cd int NOT NULL, srv_cd int NOT NULL, scheme_cd int NOT NULL, status int NULL);
CREATE TABLE srv_mst_rt (scheme_cd int NOT NULL, chrg_cd int NOT NULL, srv_cd int NOT NULL, ptn_cls_cd int NOT NULL, std_rt_1 numeric(12,2) NULL, min_std_rt_1 numeric(12,2) NULL, max_std_rt_1 numeric(12,2) NULL, std_rt_2 numeric(12,2) NULL, min_std_rt_2 numeric(12,2) NULL, max_std_rt_2 numeric(12,2) NULL, prcnt_amt_1 numeric(12,2) NULL, prcnt_amt_2 numeric(12,2) NULL, PRIMARY KEY (scheme_cd, chrg_cd, srv_cd, ptn_cls_cd));
CREATE TABLE srv_cmpnt (scheme_cd int NOT NULL, chrg_cd int NOT NULL, srv_cd int NOT NULL, chrg_cd_cmpnt int NOT NULL, srv_cd_cmpnt int NOT NULL, cmpnt_no int NOT NULL);
CREATE TABLE srv_cmpnt_amt (scheme_cd int NOT NULL, chrg_cd int NOT NULL, srv_cd int NOT NULL, chrg_cd_cmpnt int NOT NULL, srv_cd_cmpnt int NOT NULL, cmpnt_no int NOT NULL, ptn_cls_cd int NOT NULL, prcnt_amt_1 numeric(12,2) NULL, prcnt_amt_2 numeric(12,2) NULL);
CREATE TABLE ip_ptn_vst (ip_no int NOT NULL PRIMARY KEY, ptn_no int NULL, adm_dt datetime NULL, wrd_cd int NULL);
CREATE TABLE ptn_mst1 (ptn_no int NOT NULL PRIMARY KEY, ttl_cd int NULL, ptn_lst_nm varchar(50) NULL, ptn_frst_nm varchar(50) NULL, ptn_mid_nm varchar(50) NULL);
CREATE TABLE doc_mst (doc_cd int NOT NULL PRIMARY KEY, ttl_cd int NULL, doc_lst_nm varchar(50) NULL, doc_frst_nm varchar(50) NULL, doc_mid_nm varchar(50) NULL);
CREATE TABLE athrty_mst (athrty_cd int NOT NULL PRIMARY KEY, athrty_ttl_cd int NULL, athrty_lst_nm varchar(50) NULL, athrty_frst_nm varchar(50) NULL, athrty_mid_nm varchar(50) NULL);
CREATE TABLE var_def (usr_id varchar(30) NOT NULL PRIMARY KEY, csh_dept_cd int NULL, wing_cd int NULL, vch_chrg_cd int NULL, ptn_cls_cd int NULL, cash_flg char(1) NULL, chq_flg char(1) NULL, card_flg char(1) NULL);
CREATE TABLE nst_tst_ord_det (req_no int NOT NULL, ip_no int NOT NULL, chrg_cd int NOT NULL, tst_code int NOT NULL, req_date datetime NULL, req_time datetime NULL, ord_status int NULL, LabRefNo int NULL, VoucherNo int NULL, RefNo int NULL);
CREATE TABLE chrg_mst (chrg_cd int NOT NULL PRIMARY KEY, chrg_dcd varchar(100) NULL);
CREATE TABLE srv_mst (chrg_cd int NOT NULL, srv_cd int NOT NULL, srv_desc varchar(100) NULL, PRIMARY KEY (chrg_cd, srv_cd));
CREATE TABLE bnk_gl (bnk_cd int NOT NULL PRIMARY KEY, bnk_nm varchar(100) NULL);
CREATE TABLE CurrencySetupMst (Curr_Code int NOT NULL PRIMARY KEY, Symbol varchar(10) NULL, CurrName varchar(30) NULL, CurrConversion varchar(10) NULL, DecimalName varchar(30) NULL, Detflag char(1) NULL);
CREATE TABLE acmaindivs (ACmnDivnum int NOT NULL PRIMARY KEY, ACmnDivtag varchar(30) NULL);
CREATE TABLE acmainLocs (ACmnlsnum int NOT NULL PRIMARY KEY, ACmnlstag varchar(30) NULL);
CREATE TABLE str_mst (str_cd int NOT NULL PRIMARY KEY, str_dcd varchar(100) NULL, ACmnDivnum int NULL, ACmnlsnum int NULL);
CREATE TABLE pharmasecurity (usr_id varchar(30) NOT NULL, str_cd int NOT NULL);
CREATE TABLE usr_det (usr_id varchar(30) NOT NULL, str_cd int NULL);
CREATE TABLE rcpt_main (rcpmaingen int NOT NULL PRIMARY KEY, rcpmaindt datetime NULL);
CREATE TABLE rcpt_detail (rcpdetailimcode int NOT NULL, rcpdetailporef int NULL);
CREATE TABLE Po_Header (pomainidn int NOT NULL PRIMARY KEY, pomaindate datetime NULL);
CREATE TABLE CTRL_IMAGING (Ctrl_typ varchar(30) NOT NULL, Ctrl_Name varchar(50) NULL, Back_color varchar(30) NULL, Fore_Color varchar(30) NULL, Font_Name varchar(50) NULL, Font_Size numeric(5,2) NULL, Font_Style int NULL);
CREATE TABLE NetIDParam (NetID int NOT NULL, ParamID smallint NOT NULL, ParamType varchar(30) NOT NULL, ParamName varchar(50) NOT NULL, ParamDescription varchar(100) NULL, ParamValue1 varchar(255) NULL, ParamValue2 varchar(255) NULL, ForUserID varchar(30) NULL, modcd int NULL, submodcd int NULL, Isactive bit NULL, crtdttm datetime NULL, crtusrid varchar(30) NULL, updtdttm datetime NULL, updtusrid varchar(30) NULL, verno int NULL, PRIMARY KEY (NetID, ParamID));
CREATE TABLE cwfrmsetup (CoCode varchar(10) NOT NULL, DivCode int NOT NULL, LocCode int NOT NULL, ModCd int NOT NULL, SubModCd int NOT NULL, FormName varchar(100) NOT NULL, ControlType varchar(30) NOT NULL, ControlName varchar(100) NOT NULL, FormProperty varchar(100) NULL, PropertyName varchar(100) NULL, PropertyValue varchar(100) NULL);
GO
-- The active parameters of a NetID of one type, all of them or the one with ParamID or ParamName.
CREATE PROCEDURE SpSelNetIDParam @NetID int, @ParamType varchar(30), @ParamID int = 0, @ParamName varchar(50) = ''
AS
SELECT NetID, ParamID, ParamType, ParamName, ParamDescription, ParamValue1, ParamValue2, ForUserID, modcd, submodcd, Isactive, crtdttm, crtusrid, updtdttm, updtusrid, verno
  FROM NetIDParam
 WHERE NetID = @NetID AND ParamType = @ParamType AND Isactive = 1
   AND (@ParamID = 0 OR ParamID = @ParamID)
   AND (LTRIM(RTRIM(@ParamName)) = '' OR ParamName = LTRIM(RTRIM(@ParamName)))
 ORDER BY ParamID;
GO
-- The control settings of one form of a module at a company, division and location.
CREATE PROCEDURE spselcwfrmsetup @CoCode varchar(10), @DivCode int, @LocCode int, @ModCd int, @SubModCd int, @FormName varchar(100)
AS
SELECT ControlType, ControlName, FormProperty, PropertyName, PropertyValue
  FROM cwfrmsetup
 WHERE CoCode = @CoCode AND DivCode = @DivCode AND LocCode = @LocCode AND ModCd = @ModCd AND SubModCd = @SubModCd AND FormName = @FormName;
GO
