#!/usr/bin/env bash
# Builds both programs, the stand-ins and the tests, then runs all the tests under Mono.
set -eu
cd "$(dirname "$0")/.."
gcc -shared -fPIC -O2 -o stubs/libkernel32.so stubs/kernel32.c
gcc -shared -fPIC -O2 -o stubs/libptycom.so stubs/ptycom.c -ldl
dotnet build tests/Tests.vbproj -nologo -v q
LD_LIBRARY_PATH=$PWD/stubs LD_PRELOAD=$PWD/stubs/libptycom.so \
  mono ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe tests/bin/Debug/net48/Tests.dll -parallel none -noshadow "$@"
