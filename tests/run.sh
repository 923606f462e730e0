#!/usr/bin/env bash
# Builds the program and its tests, starts the test database, and runs the NUnit tests under
# mono and Xvfb. The console runner is copied beside the tests so that Application.StartupPath
# (where the program keeps INI\) is the tests' own folder.
set -euo pipefail
root=$(cd "$(dirname "$0")/.." && pwd)
bash "$root/db/start.sh"
dotnet build "$root/tests/CsvTransfer.Tests/CsvTransfer.Tests.vbproj" -nologo -v q
out="$root/tests/CsvTransfer.Tests/bin/Debug/net48"
cp -r "$(ls -d ~/.nuget/packages/nunit.consolerunner/3.16.3/tools)"/. "$out/"
cp "$root/src/INI/MATE_INI.xml" "$out/INI/"
cd "$out"
set +e
MONO_IOMAP=all xvfb-run -a -s "-screen 0 1280x1024x24" mono nunit3-console.exe --inprocess --noresult CsvTransfer.Tests.dll "$@" | tee nunit.out
rc=${PIPESTATUS[0]}
sed -nE 's/^ *Test Count: [0-9]+, Passed: ([0-9]+), Failed: ([0-9]+).*/\1 passed, \2 failed/p' nunit.out | tail -1
exit $rc
