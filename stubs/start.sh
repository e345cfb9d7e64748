#!/usr/bin/env bash
# Starts the updater as a clinic's PC would: `stubs/start.sh [ARG]` (A, R, C1, C2, C3, ALL, HospFile,
# TABLETPC, TABLETPC_WPF). Builds it, starts the hospital DB and the vendor stand-in (seeded on the
# first start), the web server stand-in, and runs velleVik.exe in $VELLEVIK_RUN (default
# /tmp/vellevik-run) with SuClient.ini from src/ and the vendor server set to 127.0.0.1.
set -eu
here=$(cd "$(dirname "$0")" && pwd)
run=${VELLEVIK_RUN:-/tmp/vellevik-run}
web=${VELLEVIK_WEB:-/tmp/vellevik-web}
bash "$here/build.sh"
fresh=$([ -d "${VELLEVIK_DB:-/tmp/vellevik-db}/vendor/cpm" ] && echo no || echo yes)
bash "$here/db.sh" start
if [ "$fresh" = yes ]; then
  bash "$here/db.sh" seed "$here/pelnodexMain/bin/Debug"
  bash "$here/db.sh" reset
fi
mkdir -p "$run" "$web"
cp -r "$here/../src/bin/Debug/." "$run/"
[ -f "$run/SuClient.ini" ] || cp "$here/../src/SuClient.ini" "$run/"
sed -i 's|<value>203.0.113.10</value>|<value>127.0.0.1</value>|' "$run/velleVik.exe.config"
cp "$here/pelnodexVersionConversion/bin/Debug/pelnodexVersionConversion.dll" "$web/"
listening() { (exec 3<> /dev/tcp/127.0.0.1/8089) 2> /dev/null; }
if ! listening; then
  mono "$here/HttpStub/bin/Debug/HttpStub.exe" 8089 "$web" > "$web.log" 2>&1 &
  for _ in $(seq 50); do listening && break; sleep 0.2; done
fi
cd "$run"
MONO_IOMAP=all http_proxy=http://127.0.0.1:8089 exec mono velleVik.exe "$@"
