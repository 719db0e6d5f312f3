#!/usr/bin/env bash
# Builds both programs, the stand-ins and the tests, then runs the tests under Xvfb (open to the
# unprivileged user that the administrator test runs as) with the Windows path shim preloaded, and
# with Mono's registry and event log in a folder of their own.
set -euo pipefail
cd "$(dirname "$0")"
gcc -shared -fPIC -O2 -o stubs/winpaths/winpaths.so stubs/winpaths/winpaths.c -ldl
dotnet build Updater.slnx
state=$(mktemp -d)
export MONO_REGISTRY_PATH="$state/registry" MONO_EVENTLOG_TYPE="local:$state/eventlog"
LD_PRELOAD="$PWD/stubs/winpaths/winpaths.so" xvfb-run -a -s "-ac -screen 0 1024x768x24" dotnet test tests/Tests.vbproj --no-build | tee "$state/test.log"
sed -n 's/.*Failed: *\([0-9]*\), Passed: *\([0-9]*\),.*/tests: \2 passed, \1 failed/p' "$state/test.log"
