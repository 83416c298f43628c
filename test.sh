#!/bin/bash
# Installs what the build and the tests need, builds everything and runs the tests under Xvfb, with
# the SQL Server stand-in listening on port 1433. Ends with the line "N passed, N failed".
set -e
cd "$(dirname "$0")"
if ! command -v mono >/dev/null || ! command -v xvfb-run >/dev/null; then
    sudo=$([ "$(id -u)" = 0 ] || echo sudo)
    $sudo apt-get update -q
    DEBIAN_FRONTEND=noninteractive $sudo apt-get install -y -q mono-devel libmono-system-windows-forms4.0-cil libsqlite3-0 xvfb xauth
fi
dotnet build stubs/SqlServer/SqlServer.vbproj
dotnet build tests/Tests.vbproj
mono stubs/SqlServer/bin/Debug/net48/SqlServer.exe &
trap "kill $!" EXIT
sleep 2
set +e
xvfb-run -a mono ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe tests/bin/Debug/net48/Tests.dll -noappdomain -parallel none | tee /tmp/xunit.log
wynik=${PIPESTATUS[0]}
awk -F'[:,] *' '/Total:/ { print $2 - $4 - $6 - $8 " passed, " $4 + $6 " failed" }' /tmp/xunit.log
exit $wynik
