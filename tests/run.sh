#!/bin/bash
# Builds the whole suite, then runs every test under Xvfb with NUnit's console runner on Mono.
set -e
cd "$(dirname "$0")/.."
./build.sh
dotnet build tests/Tests.vbproj -nologo -v q -clp:ErrorsOnly
runner=$(ls ~/.nuget/packages/nunit.consolerunner/3.16.3/tools/nunit3-console.exe)
set +e -o pipefail
MONO_IOMAP=all xvfb-run -a -s "-screen 0 1280x1024x24" mono "$runner" tests/bin/Tests.dll --noresult --inprocess --workers=1 \
    --work=tests/bin "$@" | tee tests/bin/output.txt
rc=$?
sed -n 's/^ *Test Count: [0-9]*, Passed: \([0-9]*\), Failed: \([0-9]*\).*/\1 passed, \2 failed/p' tests/bin/output.txt
exit $rc
