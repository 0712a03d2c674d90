#!/usr/bin/env bash
# Builds the program, both stand-ins and the tests, then runs the tests under Mono with a HOME of
# their own (Mono keeps the registry there) and ends with the plain "N passed, N failed" line.
# Run it under an X display, for example: xvfb-run -a bash tests/run.sh
set -euo pipefail
cd "$(dirname "$0")/.."
dotnet build tests/InstantCloneLookup.Tests -nologo -v quiet
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
log=$(mktemp)
status=0
HOME=$(mktemp -d) mono "$runner" tests/InstantCloneLookup.Tests/bin/Debug/net48/InstantCloneLookup.Tests.dll -parallel none | tee "$log" || status=$?
summary=$(grep -o 'Total: [0-9]*, Errors: [0-9]*, Failed: [0-9]*' "$log" | tr -dc '0-9 ' ) || true
read -r total errors failed <<< "${summary:-0 1 0}"
echo "$((total - errors - failed)) passed, $((errors + failed)) failed"
exit "$status"
