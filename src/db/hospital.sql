-- The hospital DB: the tables that the updater reads and writes.
CREATE DATABASE IF NOT EXISTS cs2002 DEFAULT CHARACTER SET utf8;
USE cs2002;

CREATE TABLE IF NOT EXISTS setup (
  su_kwamok varchar(2) NOT NULL,
  su_no varchar(3) NOT NULL,
  su_value varchar(200) NOT NULL DEFAULT '',
  PRIMARY KEY (su_kwamok, su_no)
);

CREATE TABLE IF NOT EXISTS eclickfiles (
  ef_filename varchar(70) NOT NULL,
  ef_path varchar(50) NOT NULL,
  ef_version varchar(10) NOT NULL,
  ef_fileversion varchar(20) NOT NULL,
  ef_lastwritetime datetime NOT NULL,
  ef_file longblob DEFAULT NULL,
  ef_byte int(11) NOT NULL,
  ef_etc1 varchar(10) NOT NULL,
  ef_etc2 varchar(10) NOT NULL,
  ef_etc3 varchar(10) NOT NULL,
  ef_etc4 varchar(10) NOT NULL,
  ef_etc5 varchar(10) NOT NULL,
  PRIMARY KEY (ef_filename, ef_path),
  KEY efindex1 (ef_version)
);
CREATE TABLE IF NOT EXISTS eclickfiles_test LIKE eclickfiles;
CREATE TABLE IF NOT EXISTS eclickfiles_hptest LIKE eclickfiles;

CREATE TABLE IF NOT EXISTS versionlist (
  vl_gubun varchar(3) NOT NULL,
  vl_version varchar(10) NOT NULL,
  vl_conversion text,
  vl_convfile longblob,
  vl_subject varchar(200) NOT NULL DEFAULT '',
  vl_note text,
  vl_etc1 varchar(10) NOT NULL DEFAULT '',
  vl_etc2 varchar(10) NOT NULL DEFAULT '',
  vl_date datetime NOT NULL DEFAULT CURRENT_TIMESTAMP,
  PRIMARY KEY (vl_gubun, vl_version)
);
CREATE TABLE IF NOT EXISTS versionlist_test LIKE versionlist;
CREATE TABLE IF NOT EXISTS versionlist_hptest LIKE versionlist;

CREATE TABLE IF NOT EXISTS computer (
  computer_name varchar(50) NOT NULL,
  computer_uname varchar(50) NOT NULL DEFAULT '',
  PRIMARY KEY (computer_name)
);

CREATE TABLE IF NOT EXISTS proupdateclient (
  puc_gubun varchar(3) NOT NULL,
  puc_yoyangkiho varchar(20) NOT NULL,
  puc_computername varchar(50) NOT NULL,
  puc_version varchar(10) NOT NULL,
  puc_uname varchar(50) NOT NULL DEFAULT '',
  puc_date datetime NOT NULL DEFAULT CURRENT_TIMESTAMP,
  PRIMARY KEY (puc_gubun, puc_yoyangkiho, puc_computername, puc_version)
);

CREATE USER IF NOT EXISTS 'csuser'@'%' IDENTIFIED BY '<HOSPITAL_DB_PASSWORD>';
GRANT ALL ON cs2002.* TO 'csuser'@'%';
