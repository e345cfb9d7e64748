#!/usr/bin/env bash
# The two MariaDB servers of a run: the hospital DB (port 3106, schema from src/db) and the stand-in
# for the vendor's update server (port 3108, database cpm from stubs/cpm), each with its own data
# folder under $VELLEVIK_DB (default /tmp/vellevik-db).
# Usage: db.sh start [hospital|vendor] | stop [hospital|vendor] | seed BIN | reset
set -eu
here=$(cd "$(dirname "$0")" && pwd)
root=${VELLEVIK_DB:-/tmp/vellevik-db}
port() { [ "$1" = hospital ] && echo 3106 || echo 3108; }
sql() { mariadb --no-defaults --default-character-set=utf8mb4 -S "$root/$1/sock" -uroot; }
start() {
  local d=$root/$1
  if [ ! -d "$d/mysql" ]; then
    mkdir -p "$d"
    mariadb-install-db --no-defaults --user=root --datadir="$d" --auth-root-authentication-method=normal \
      --skip-test-db > "$root/$1-install.log" 2>&1
  fi
  if ! mariadb-admin --no-defaults -S "$d/sock" -uroot ping > /dev/null 2>&1; then
    mariadbd --no-defaults --user=root --datadir="$d" --port="$(port "$1")" --bind-address=127.0.0.1 \
      --socket="$d/sock" --pid-file="$d/pid" --skip-name-resolve --character-set-server=utf8mb4 --log-error="$root/$1.log" &
    for _ in $(seq 60); do mariadb-admin --no-defaults -S "$d/sock" -uroot ping > /dev/null 2>&1 && break; sleep 0.5; done
  fi
  if [ "$1" = hospital ]; then sql hospital < "$here/../src/db/hospital.sql"; else sql vendor < "$here/cpm/schema.sql"; fi
}
stop() { [ -f "$root/$1/pid" ] && kill "$(cat "$root/$1/pid")" 2> /dev/null; while [ -S "$root/$1/sock" ]; do sleep 0.3; done; }
case $1 in
  start) for s in ${2:-hospital vendor}; do start "$s"; done ;;
  stop) for s in ${2:-hospital vendor}; do stop "$s" || true; done ;;
  seed) bash "$here/cpm/seed.sh" "$2" | sql vendor ;;
  reset)
    echo "USE cs2002; DELETE FROM eclickfiles; DELETE FROM eclickfiles_test; DELETE FROM eclickfiles_hptest;
      DELETE FROM versionlist; DELETE FROM versionlist_test; DELETE FROM versionlist_hptest;
      DELETE FROM proupdateclient; DELETE FROM setup; DELETE FROM computer;" | sql hospital
    sql hospital < "$here/../src/db/sample.sql"
    echo "INSERT INTO cs2002.computer VALUES ('$(hostname)', '접수1');" | sql hospital ;;
esac
