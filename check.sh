#!/bin/bash
# Builds everything into app/ (the application folder) and runs the tests under Mono and Xvfb.
set -eo pipefail
cd "$(dirname "$0")"
dotnet build LabelPrintClient.slnx -nologo -v q
status=0
MONO_IOMAP=all timeout 1200 xvfb-run -a mono tests/bin/xunit.console.exe tests/bin/Tests.dll -noshadow | tee tests/bin/result.txt || status=$?
# The summary as "N passed, N failed".
sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/\1 \2 \3 \4/p' tests/bin/result.txt |
  awk '{ print $1 - $2 - $3 - $4 " passed, " $2 + $3 " failed, " $4 " skipped" }'
exit $status
