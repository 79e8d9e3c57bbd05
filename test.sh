#!/usr/bin/env bash
# Builds the mod, its stand-ins and the tests, then runs the tests under Mono.
set -uo pipefail
cd "$(dirname "$0")"
dotnet build tests/App.Tests/App.Tests.vbproj -nologo -v q || exit 1
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
mono "$runner" tests/App.Tests/bin/Debug/net48/App.Tests.dll -noshadow | tee /tmp/app-tests.log
status=${PIPESTATUS[0]}
grep -o 'Total: [0-9]*, Errors: [0-9]*, Failed: [0-9]*, Skipped: [0-9]*' /tmp/app-tests.log |
  awk -F'[:,] *' '{ printf "Tests: %d passed, %d failed, %d skipped\n", $2 - $4 - $6 - $8, $4 + $6, $8 }'
exit $status
