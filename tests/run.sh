#!/usr/bin/env bash
# Builds the site and the tests, starts the host on the tests' own database (db/schema.sql +
# tests/test-data.sql), runs the tests through it, stops the host and prints "N passed, N failed".
set -uo pipefail
root=$(cd "$(dirname "$0")/.." && pwd)
export EMR_URL="http://127.0.0.1:${EMR_PORT:-8471}"
EMR_DATA="$root/tests/test-data.sql" "$root/host/start.sh" || exit 1
trap '"$root/host/stop.sh"' EXIT
dotnet build "$root/tests/App.Tests.vbproj" -nologo -v quiet -clp:ErrorsOnly || exit 1
runner=$(ls -d ~/.nuget/packages/nunit.consolerunner/3.16.3/tools/nunit3-console.exe)
cd "$root/tests/bin"
mono "$runner" App.Tests.dll --noresult --noheader > console.log 2>&1
status=$?
cat console.log
passed=$(grep -oP 'Passed: \K[0-9]+' console.log | head -1)
failed=$(grep -oP 'Failed: \K[0-9]+' console.log | head -1)
echo "${passed:-0} passed, ${failed:-0} failed"
[ "$status" -eq 0 ] && [ "${passed:-0}" -gt 0 ]
