#!/usr/bin/env bash
# Builds the updater, its stand-ins and the tests, starts the databases and the web stand-in (and
# Xvfb when no DISPLAY is set) and runs the tests under Mono. Extra argument: a part of a test's name.
set -eu
cd "$(dirname "$0")/.."
bash stubs/build.sh
dotnet build tests/velleVik.Tests/velleVik.Tests.vbproj -v q -nologo -clp:ErrorsOnly
cp src/bin/Debug/libkernel32ini.so src/bin/Debug/System.Management.dll tests/velleVik.Tests/bin/Debug/
bash stubs/db.sh start
rm -rf "${TMPDIR:-/tmp}/vvt"
web=$(mktemp -d)
cp stubs/pelnodexVersionConversion/bin/Debug/pelnodexVersionConversion.dll "$web/"
mono stubs/HttpStub/bin/Debug/HttpStub.exe 8088 "$web" > "$web/log" 2>&1 &
trap 'kill %1 2> /dev/null' EXIT
if [ -z "${DISPLAY:-}" ]; then
  pgrep -f "Xvfb :77" > /dev/null || rm -f /tmp/.X77-lock /tmp/.X11-unix/X77
  Xvfb :77 -screen 0 1024x768x24 > /dev/null 2>&1 &
  export DISPLAY=:77
  sleep 1
fi
cd tests/velleVik.Tests/bin/Debug
MONO_IOMAP=all http_proxy=http://127.0.0.1:8088 mono velleVik.Tests.exe "$@"
