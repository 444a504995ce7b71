#!/usr/bin/env bash
# Builds both programs, the stand-ins and the tests, then runs all the tests under Mono (a display is needed).
set -euo pipefail
cd "$(dirname "$0")/.."
gcc -shared -fPIC -O2 -o stubs/libkernel32.so stubs/kernel32.c
gcc -shared -fPIC -O2 -o stubs/libptycom.so stubs/ptycom.c -ldl
dotnet build tests/Tests.vbproj -nologo -v q
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
out=$(mktemp) rc=0
LD_LIBRARY_PATH=$PWD/stubs LD_PRELOAD=$PWD/stubs/libptycom.so mono "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
  tests/bin/Debug/net48/Tests.dll -parallel none -noshadow "$@" 2>&1 | grep -v '^ALSA lib' | tee "$out" || rc=$?
awk -F'[:,] *' '/Total:/ {print $2-$4-$6-$8 " passed, " $4+$6 " failed"}' "$out"
rm -f "$out"
exit $rc
