-- Stand-in for the vendor's update server: its database cpm, reached as root.
CREATE DATABASE IF NOT EXISTS cpm DEFAULT CHARACTER SET utf8;
USE cpm;

CREATE TABLE IF NOT EXISTS cs (
  cs_gubun varchar(3) NOT NULL,
  cs_code varchar(20) NOT NULL,
  cs_lymd varchar(8) NOT NULL DEFAULT '',
  cs_jungji varchar(8) NOT NULL DEFAULT '',
  cs_etc15 varchar(10) NOT NULL DEFAULT '',
  cs_testupdate varchar(1) NOT NULL DEFAULT '',
  PRIMARY KEY (cs_gubun, cs_code)
);

CREATE TABLE IF NOT EXISTS eclickfiles (
  ef_filename varchar(70) NOT NULL,
  ef_path varchar(50) NOT NULL,
  ef_version varchar(10) NOT NULL,
  ef_fileversion varchar(20) NOT NULL,
  ef_lastwritetime datetime NOT NULL,
  ef_file longblob DEFAULT NULL,
  ef_byte int(11) NOT NULL,
  ef_etc1 varchar(10) NOT NULL DEFAULT '',
  ef_etc2 varchar(10) NOT NULL DEFAULT '',
  ef_etc3 varchar(10) NOT NULL DEFAULT '',
  ef_etc4 varchar(10) NOT NULL DEFAULT '',
  ef_etc5 varchar(10) NOT NULL DEFAULT '',
  PRIMARY KEY (ef_filename, ef_path, ef_version)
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

CREATE TABLE IF NOT EXISTS proupdate (
  p_yoyangkiho varchar(20) NOT NULL,
  p_sangho varchar(100) NOT NULL DEFAULT '',
  p_version varchar(10) NOT NULL,
  p_date datetime NOT NULL DEFAULT CURRENT_TIMESTAMP,
  PRIMARY KEY (p_yoyangkiho, p_version)
);

CREATE TABLE IF NOT EXISTS proupdateclient (
  pul_gubun varchar(3) NOT NULL,
  pul_yoyangkiho varchar(20) NOT NULL,
  pul_computername varchar(50) NOT NULL,
  pul_version varchar(10) NOT NULL,
  pul_uname varchar(50) NOT NULL DEFAULT '',
  pul_date datetime NOT NULL DEFAULT CURRENT_TIMESTAMP,
  PRIMARY KEY (pul_gubun, pul_yoyangkiho, pul_computername, pul_version)
);

DROP USER IF EXISTS 'root'@'127.0.0.1', 'root'@'::1';
CREATE USER IF NOT EXISTS 'root'@'%' IDENTIFIED BY '<VENDOR_DB_PASSWORD>';
GRANT ALL ON *.* TO 'root'@'%';
