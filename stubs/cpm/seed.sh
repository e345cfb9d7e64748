#!/usr/bin/env bash
# Seed of the vendor's update server stand-in (database cpm): the clinic's cs row, the files
# (GZip-compressed in ef_file, with the real size and write time of the uncompressed file) and the
# versions. Prints SQL. Usage: seed.sh BIN, where BIN holds the stand-in program pelnodexMain.exe.
set -eu
here=$(cd "$(dirname "$0")" && pwd)
bin=$1
stage=$(mktemp -d)
trap 'rm -rf "$stage"' EXIT
file_row() { # table name path version source
  cp "$5" "$stage/$2"
  touch -d '2026-08-01 09:30:00' "$stage/$2"
  local hex bytes time
  hex=$(gzip -9 -n -c "$stage/$2" | od -An -v -tx1 | tr -d ' \n')
  bytes=$(stat -c %s "$stage/$2")
  time=$(date -r "$stage/$2" '+%Y-%m-%d %H:%M:%S')
  echo "INSERT INTO $1 (ef_filename, ef_path, ef_version, ef_fileversion, ef_lastwritetime, ef_file, ef_byte)" \
       "VALUES ('$2', '$(printf '%s' "$3" | sed 's/\\/\\\\/g')', '$4', '1.0.0.0', '$time', 0x$hex, $bytes);"
}
echo "USE cpm;"
for t in cs eclickfiles eclickfiles_test eclickfiles_hptest versionlist versionlist_test versionlist_hptest proupdate proupdateclient; do
  echo "DELETE FROM $t;"
done
echo "INSERT INTO cs (cs_gubun, cs_code, cs_testupdate) VALUES ('001', '12345678', '0');"
file_row eclickfiles pelnodexMain.exe '' V00020001 "$bin/pelnodexMain.exe"
file_row eclickfiles Report.txt '\Report' V00020001 "$here/files/Report.txt"
file_row eclickfiles pelnodexTabletPc.exe '' V00021500 "$bin/pelnodexMain.exe"
file_row eclickfiles pelnodexDataConversion.exe '' V00021500 "$bin/pelnodexMain.exe"
file_row eclickfiles pelnodexInstall.exe '' V00021500 "$bin/pelnodexMain.exe"
file_row eclickfiles notice.txt '' V00021600 "$here/files/notice.txt"
file_row eclickfiles_hptest hptest.txt '' V00030001 "$here/files/hptest.txt"
file_row eclickfiles_hptest pelnodexMain.exe '' V00030001 "$bin/pelnodexMain.exe"
file_row eclickfiles_test pelnodexMain.exe '' V00030002 "$bin/pelnodexMain.exe"
file_row eclickfiles_test test.txt '' V00030002 "$here/files/test.txt"
cat <<'SQL'
INSERT INTO versionlist (vl_gubun, vl_version, vl_conversion, vl_subject, vl_note) VALUES
  ('001', 'V00020001', '', '2.0 배포', '첫 배포'),
  ('001', 'V00021500', 'conversion 2.15', '2.15 배포', '변환 있음'),
  ('001', 'V00021600', '', '2.16 배포', '공지 파일');
INSERT INTO versionlist_hptest (vl_gubun, vl_version, vl_subject) VALUES ('001', 'V00030001', '병원 테스트');
INSERT INTO versionlist_test (vl_gubun, vl_version, vl_subject) VALUES ('001', 'V00030002', '테스트 테이블');
SQL
