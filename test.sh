#!/usr/bin/env bash
# Builds both programs, the stand-ins and the tests, then runs the tests under Xvfb with the
# Windows path shim preloaded.
set -euo pipefail
cd "$(dirname "$0")"
gcc -shared -fPIC -O2 -o stubs/winpaths/winpaths.so stubs/winpaths/winpaths.c -ldl
dotnet build Updater.slnx
LD_PRELOAD="$PWD/stubs/winpaths/winpaths.so" xvfb-run -a dotnet test tests/Tests.vbproj --no-build
