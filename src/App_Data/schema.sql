-- Tables of the radiology worklist. Codes and numbers are text, as the page's filters compare them with strings.
CREATE OR REPLACE FUNCTION nvl(anycompatible, anycompatible) RETURNS anycompatible LANGUAGE sql AS 'SELECT coalesce($1, $2)';

CREATE TABLE users (us_code varchar(20) PRIMARY KEY, us_name varchar(100), ho_code varchar(10), outlet_code varchar(10));
CREATE TABLE usermenu (ho_code varchar(10), us_code varchar(20), cmenu_module varchar(10), cmenu_uniqueid varchar(60));
CREATE TABLE radiologyparameter (ho_code varchar(10), outlet_code varchar(10), rpc_orderacceptreq char(1));
CREATE TABLE hospitalsettings (ho_code varchar(10) PRIMARY KEY, pacslink varchar(300), pacslinkformat varchar(20), pacsusername varchar(50), pacspassword varchar(50));
CREATE TABLE doctor (do_code varchar(10) PRIMARY KEY, doc_name varchar(100), doc_status char(1), ho_code varchar(10));
CREATE TABLE userradiolink (us_code varchar(20), do_code varchar(10));
CREATE TABLE progroup (pg_code varchar(10) PRIMARY KEY, pgc_desc varchar(100), pgc_module char(1));
CREATE TABLE userprogroup (us_code varchar(20), pg_code varchar(10));
CREATE TABLE procategory (pc_code varchar(10) PRIMARY KEY, pcc_desc varchar(100), pcc_type char(1), pcc_status char(1));
CREATE TABLE prodescription (pd_code varchar(10) PRIMARY KEY, pdc_desc varchar(200), pg_code varchar(10), pc_code varchar(10));
CREATE TABLE billmast (bmc_slno varchar(20) PRIMARY KEY, bm_no varchar(20), pt_no varchar(20), ptc_name varchar(100), ptc_sex char(1), ptc_age varchar(10),
  bmc_loadd1 varchar(200), bmc_mobileno varchar(20), bmc_cacr varchar(10), do_code varchar(10), ho_code varchar(10), outlet_code varchar(10));
CREATE TABLE billdetl (bmc_slno varchar(20), bmc_cnt varchar(10), pd_code varchar(10), bmd_date date, bdc_radorderno varchar(20), bdc_radaccepted char(1),
  bmc_studystatus char(1), bmc_priority char(1), bmc_assignstudy char(1), bdc_linkno varchar(20), bdc_remarks varchar(300), bdc_techinstns varchar(300),
  PRIMARY KEY (bmc_slno, bmc_cnt, pd_code));
CREATE TABLE scanresult (bmc_slno varchar(20), bmc_cnt varchar(10), pd_code varchar(10), scan_no varchar(20), scan_entered char(1), scan_checked char(1),
  scan_printed char(1), scan_checkuscode varchar(20), scan_entdate timestamp, scandata text, src_delivered char(1), src_repstatus char(1),
  src_deliveredto varchar(100), src_deliverytime timestamp, src_blockuser varchar(20), PRIMARY KEY (bmc_slno, bmc_cnt, pd_code));
CREATE TABLE assignstudy (bmc_slno varchar(20), bmc_cnt varchar(10), pd_code varchar(10), do_code varchar(10), as_assignedby varchar(20));
CREATE TABLE tagradiology (trn_no serial PRIMARY KEY, bmc_slno varchar(20), bmc_cnt varchar(10), pd_code varchar(10), trc_name varchar(100),
  trn_maintrno integer NOT NULL DEFAULT 0, us_code varchar(20));
