#!/usr/bin/env bash
# Installs and builds everything, starts MariaDB for the YunApp tests and runs the NUnit tests under Xvfb.
# The tests start the SQL Server and order API stand-ins themselves, on fresh copies of their data.
set -eu
cd "$(dirname "$0")/.."
bash install.sh
bash build.sh
bash stubs/YunApp/mariadb.sh
runner=$(ls "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/nunit.consolerunner/3.16.3/tools/nunit3-console.exe)
cd tests/bin/Release
export MONO_IOMAP=all
rc=0
xvfb-run -a -s "-screen 0 1280x1024x24" mono "$runner" SyncOrders.Tests.exe --noheader || rc=$?
summary=$(grep -o 'total="[0-9]*" passed="[0-9]*" failed="[0-9]*"' TestResult.xml | head -1)
passed=$(echo "$summary" | sed 's/.*passed="\([0-9]*\)".*/\1/'); failed=$(echo "$summary" | sed 's/.*failed="\([0-9]*\)".*/\1/')
echo "${passed:-0} passed, ${failed:-0} failed"
exit $rc
