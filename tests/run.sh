#!/usr/bin/env bash
# Builds and runs all the tests: host/start.sh first (MariaDB, a fresh database with the schema
# and the sample data, the build, the page on 127.0.0.1:8080), then NUnit under Mono.
set -e
cd "$(dirname "$0")/.."
bash host/start.sh
dotnet build tests/Tests.vbproj -nologo -v q
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
runner=$(ls -d "$packages"/nunit.consolerunner/*/tools/nunit3-console.exe | tail -n 1)
set +e
mono "$runner" tests/bin/Debug/net48/Tests.dll --inprocess --noresult | tee /tmp/promisereserve-tests.log
status=${PIPESTATUS[0]}
set -e
summary=$(grep -m1 'Test Count:' /tmp/promisereserve-tests.log)
passed=$(sed -n 's/.*Passed: \([0-9]*\).*/\1/p' <<<"$summary")
failed=$(sed -n 's/.*Failed: \([0-9]*\).*/\1/p' <<<"$summary")
echo "${passed:-0} passed, ${failed:-0} failed"
exit "$status"
