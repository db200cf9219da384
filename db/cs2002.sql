-- The cs2002 tables and columns that frmCallCenter reads. snYYYY holds one year of receipts:
-- services.sh creates it for the year of yesterday, the table that snSearch reads.
CREATE DATABASE IF NOT EXISTS cs2002 DEFAULT CHARACTER SET utf8mb4;
USE cs2002;

CREATE TABLE IF NOT EXISTS setup (
  su_kwamok VARCHAR(10), su_no VARCHAR(10), su_value VARCHAR(255)
);

CREATE TABLE IF NOT EXISTS wj (
  wj_chart VARCHAR(20), wj_suname VARCHAR(50), wj_birthday VARCHAR(20), wj_hptel VARCHAR(30), wj_tel VARCHAR(30)
);

CREATE TABLE IF NOT EXISTS it (
  it_auto INT AUTO_INCREMENT PRIMARY KEY, it_chart VARCHAR(20), it_gubun VARCHAR(1), it_bscode VARCHAR(20),
  it_sex VARCHAR(1), it_suname VARCHAR(50), it_fymd VARCHAR(8), it_ibymd VARCHAR(8), it_teymd VARCHAR(8), it_jinchal VARCHAR(10)
);

CREATE TABLE IF NOT EXISTS misu (
  ms_chart VARCHAR(20), ms_restkumak INT, ms_end VARCHAR(1)
);

CREATE TABLE IF NOT EXISTS card (
  ca_saup VARCHAR(10), ca_weibgu VARCHAR(1), ca_chart VARCHAR(20), ca_yuhyung VARCHAR(10), ca_number VARCHAR(20), ca_ymd VARCHAR(8)
);

CREATE TABLE IF NOT EXISTS doctor (
  doctor_code VARCHAR(10), doctor_kwamok VARCHAR(2), doctor_jungji VARCHAR(1), doctor_name VARCHAR(50)
);

CREATE TABLE IF NOT EXISTS kt (
  kt_code VARCHAR(10), kt_myung VARCHAR(50)
);

CREATE TABLE IF NOT EXISTS bsh (
  bsh_itauto INT, bsh_ymd VARCHAR(8)
);

CREATE TABLE IF NOT EXISTS sn2026 (
  sn_number VARCHAR(20), sn_chart VARCHAR(20), sn_yuhyung VARCHAR(10), sn_sunapgu VARCHAR(10), sn_magamgu VARCHAR(10),
  sn_saup VARCHAR(10), sn_suname VARCHAR(50), sn_fymd VARCHAR(8), sn_lymd VARCHAR(8), sn_ymd VARCHAR(8),
  sn_cash INT, sn_card INT, sn_cashyongkumak INT, sn_cashyongnum VARCHAR(30), sn_misukumak INT, sn_weibgu VARCHAR(1)
);
