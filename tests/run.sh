#!/bin/bash
# Starts the site if it is not running, builds the tests and runs them under Mono.
set -euo pipefail
cd "$(dirname "$0")/.."
bash start.sh
dotnet build -nologo -v q tests/Tests.vbproj
rc=0
mono "$(dotnet nuget locals global-packages -l | sed "s/^[^/]*//")xunit.runner.console/2.9.3/tools/net472/xunit.console.exe" tests/bin/Tests.dll | tee run/tests.log || rc=$?
awk '/Total:/ { gsub(",", ""); print "tests: " $3 - $5 - $7 - $9 " passed, " $5 + $7 " failed, " $9 " skipped" }' run/tests.log
exit $rc
