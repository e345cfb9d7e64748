#!/usr/bin/env bash
# Builds the updater (src/bin/Debug) with its stand-ins: the INI library beside it, the stand-in
# programs (stubs/*/bin/Debug).
set -eu
cd "$(dirname "$0")/.."
for p in src/velleVik.vbproj stubs/pelnodexMain/pelnodexMain.vbproj \
         stubs/pelnodexVersionConversion/pelnodexVersionConversion.vbproj stubs/HttpStub/HttpStub.vbproj; do
  dotnet build "$p" -v q -nologo -clp:ErrorsOnly
done
gcc -shared -fPIC -O2 -Wall -o src/bin/Debug/libkernel32ini.so stubs/kernel32/ini.c
