#!/usr/bin/env bash
# The tests: starts the site (start.sh), loads the tests' rows (sample.sql), builds the tests and runs them over HTTP.
set -euo pipefail
cd "$(dirname "$0")"
bash ../start.sh
PGPASSWORD=emr psql -h 127.0.0.1 -U emr -d emr -q -v ON_ERROR_STOP=1 -f sample.sql
dotnet build Tests.vbproj -nologo -v q
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
mono "$packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe" bin/DischargeSummary.Tests.dll | tee bin/results.txt
# The closing line in the plain form: N passed, N failed.
sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/\1 \2 \3 \4/p' bin/results.txt |
    awk '{ print $1 - $2 - $3 - $4 " passed, " $2 + $3 " failed" }'
