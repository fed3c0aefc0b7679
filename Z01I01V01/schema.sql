-- Local database of the label print client (SQLite). Tables, the template rows of member
-- 00000000 / PC 0000 that authentication copies to the member's own rows, and the settings rows.
CREATE TABLE IF NOT EXISTS T070SigStgMst (CODE_KBN TEXT NOT NULL, CODE_NO TEXT NOT NULL, CODE_NM TEXT,
  CONSTANT01 TEXT, CONSTANT02 TEXT, CONSTANT03 TEXT, CONSTANT04 TEXT, PRIMARY KEY (CODE_KBN, CODE_NO));
CREATE TABLE IF NOT EXISTS T070VerInf (com_member_id TEXT NOT NULL, com_pc_id TEXT NOT NULL, hyouji_ctrl TEXT NOT NULL,
  table_name TEXT NOT NULL, update_ver TEXT, download_ver TEXT, before_check_date TEXT,
  PRIMARY KEY (com_member_id, com_pc_id, hyouji_ctrl, table_name));
CREATE TABLE IF NOT EXISTS T070Numbering (com_member_id TEXT NOT NULL, com_pc_id TEXT NOT NULL, numbering_kbn TEXT NOT NULL,
  start_no TEXT NOT NULL, end_no TEXT, current_no TEXT, PRIMARY KEY (com_member_id, com_pc_id, numbering_kbn, start_no));
CREATE TABLE IF NOT EXISTS T070MenuSetting (com_member_id TEXT NOT NULL, com_pc_id TEXT NOT NULL, menu_id TEXT NOT NULL,
  menu_nm TEXT, visible_flg TEXT, PRIMARY KEY (com_member_id, com_pc_id, menu_id));
CREATE TABLE IF NOT EXISTS T070XclCtl (syori_nm TEXT NOT NULL PRIMARY KEY, pc_nm TEXT, lock_date TEXT);
CREATE TABLE IF NOT EXISTS T070GrpLinMst (com_member_id TEXT NOT NULL, com_pc_id TEXT NOT NULL, login_group_id TEXT NOT NULL,
  login_group_nm TEXT, login_password TEXT, PRIMARY KEY (com_member_id, com_pc_id, login_group_id));
CREATE TABLE IF NOT EXISTS T070UsrLinMst (com_member_id TEXT NOT NULL, com_pc_id TEXT NOT NULL, login_user_id TEXT NOT NULL,
  login_user_nm TEXT, login_group_id TEXT, PRIMARY KEY (com_member_id, com_pc_id, login_user_id));
CREATE TABLE IF NOT EXISTS T070MemberDic (com_member_id TEXT NOT NULL, com_pc_id TEXT NOT NULL, valid_from TEXT NOT NULL,
  valid_to TEXT, pc_discrm_cd TEXT, env_kbn TEXT, trd_stop_kbn TEXT, PRIMARY KEY (com_member_id, com_pc_id, valid_from));
CREATE TABLE IF NOT EXISTS T070MstBkupRestore (com_member_id TEXT NOT NULL, com_pc_id TEXT NOT NULL, startup_backup_kbn TEXT,
  exit_backup_kbn TEXT, backup_path TEXT, hoji_date INTEGER, PRIMARY KEY (com_member_id, com_pc_id));
CREATE TABLE IF NOT EXISTS T070GrpMstStg (com_member_id TEXT NOT NULL, com_pc_id TEXT NOT NULL, login_group_id TEXT NOT NULL,
  cust_com_flg TEXT, pdt_com_flg TEXT, kiji_flg TEXT, PRIMARY KEY (com_member_id, com_pc_id, login_group_id));
CREATE TABLE IF NOT EXISTS T070MemberFarPdtDic (com_member_id TEXT NOT NULL, far_pdt_cd TEXT NOT NULL, pyt_mtd_cod TEXT,
  chaku_kbn TEXT, PRIMARY KEY (com_member_id, far_pdt_cd));
CREATE TABLE IF NOT EXISTS T021DeliveryDays (from_pref TEXT NOT NULL, to_pref TEXT NOT NULL, days TEXT, PRIMARY KEY (from_pref, to_pref));
CREATE TABLE IF NOT EXISTS T021DeliveryArea (zip_cd TEXT NOT NULL PRIMARY KEY, pref_cd TEXT, area_nm TEXT);
-- Shipments made on this PC, sent to the center by the start-up sync.
CREATE TABLE IF NOT EXISTS T040Shukka (tsuiseki_no TEXT NOT NULL PRIMARY KEY, com_member_id TEXT, com_pc_id TEXT,
  todoke_nm TEXT, todoke_zip TEXT, send_flg TEXT, tsuiseki_status TEXT, collect_seisan TEXT);

INSERT OR REPLACE INTO T070SigStgMst VALUES ('22', '1', 'お知らせ', 'info', 'info.html', NULL, NULL);
INSERT OR REPLACE INTO T070SigStgMst VALUES ('33', '0', 'センター通信エラー終了日数', NULL, NULL, NULL, '3');
INSERT OR REPLACE INTO T070SigStgMst VALUES ('72', 'T021DeliveryDays', 'マスタ分割', '0', NULL, NULL, NULL);
INSERT OR REPLACE INTO T070SigStgMst VALUES ('72', 'T021DeliveryArea', 'マスタ分割', '1', NULL, NULL, NULL);
INSERT OR REPLACE INTO T070SigStgMst VALUES ('72', 'T070MemberDic', 'マスタ分割', '1', NULL, NULL, NULL);
INSERT OR REPLACE INTO T070SigStgMst VALUES ('72', 'T070MemberFarPdtDic', 'マスタ分割', '1', NULL, NULL, NULL);

INSERT OR REPLACE INTO T070VerInf VALUES ('00000000', '0000', '01', 'T021DeliveryDays', '0', '0', '19700101090000');
INSERT OR REPLACE INTO T070VerInf VALUES ('00000000', '0000', '01', 'T021DeliveryArea', '0', '0', '19700101090000');
INSERT OR REPLACE INTO T070VerInf VALUES ('00000000', '0000', '02', 'T070MemberDic', '0', '0', '19700101090000');
INSERT OR REPLACE INTO T070VerInf VALUES ('00000000', '0000', '02', 'T070MemberFarPdtDic', '0', '0', '19700101090000');
INSERT OR REPLACE INTO T070VerInf VALUES ('00000000', '0000', '06', ' ', '1.0.0', '1.0.0', '19700101090000');
INSERT OR REPLACE INTO T070VerInf VALUES ('00000000', '0000', 'AC', '利用規約同意年月日', '20000101', '20000101', '19700101090000');
INSERT OR REPLACE INTO T070Numbering VALUES ('00000000', '0000', '00', '000000000000', '000000000000', '000000000000');
INSERT OR REPLACE INTO T070MenuSetting VALUES ('00000000', '0000', '01', '発送予約', '1');
INSERT OR REPLACE INTO T070MenuSetting VALUES ('00000000', '0000', '02', '宛名印刷', '1');
