#!/bin/bash
# Builds every part and runs all the tests; exits non-zero when a build or a test fails.
# The sites' tests run against the sites as start-sites.sh serves them, with a fresh copy of the
# sample content repository; the wizard's tests run under Xvfb.
set -e
top=$(cd "$(dirname "$0")" && pwd)
cd "$top"
for project in stubs/Stubs.csproj 001_CreateVDir/src/CreateVDir.vbproj 001_CreateVDir/tests/CreateVDir.Tests.vbproj \
    002_McmsHomeport/src/McmsHomeport.csproj 002_McmsHomeport/tests/McmsHomeport.Tests.csproj \
    003_NorriTo/src/NorriTo.csproj 003_NorriTo/tests/NorriTo.Tests.csproj; do
  dotnet build -nologo -v q "$project"
done

mkdir -p run
export CMS_REPOSITORY="$top/run/test-repository.xml"
cp stubs/sample/cms/repository.xml "$CMS_REPOSITORY"
setsid ./start-sites.sh > run/sites.log 2>&1 &
trap 'kill -- -$! 2>/dev/null' EXIT
for i in $(seq 120); do
  curl -sf -o /dev/null http://127.0.0.1:8080/NorriTo/Default.aspx && break
  sleep 1
done

status=0
xvfb-run -a mono ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe \
  001_CreateVDir/tests/bin/CreateVDir.Tests.exe 002_McmsHomeport/tests/bin/McmsHomeport.Tests.dll \
  003_NorriTo/tests/bin/NorriTo.Tests.dll -noshadow -xml run/tests.xml || status=$?
grep -o '<assembly [^>]*' run/tests.xml | sed 's/.* passed="\([0-9]*\)" failed="\([0-9]*\)".* errors="\([0-9]*\)".*/\1 \2 \3/' \
  | awk '{ passed += $1; failed += $2 + $3 } END { print passed + 0 " passed, " failed + 0 " failed" }'
exit $status
