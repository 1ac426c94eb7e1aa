#!/bin/sh
# Builds the VB6 stand-in, both libraries, the example and the tests, then runs the tests under
# Mono with a virtual display (the demo-mode message boxes are real Windows Forms).
set -e
cd "$(dirname "$0")"
dotnet build example/example.vbproj -nologo -v q
dotnet build tests/Tests.vbproj -nologo -v q
PACKAGES=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: *//')
export MONO_IOMAP=all
LOG=$(mktemp)
rc=0
xvfb-run -a mono "$PACKAGES/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe" tests/bin/Debug/net48/Tests.dll "$@" >"$LOG" 2>&1 || rc=$?
cat "$LOG"
# The plain closing line: N passed, N failed.
sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/\1 \2 \3 \4/p' "$LOG" >"$LOG.sum"
rm -f "$LOG"
if [ ! -s "$LOG.sum" ]; then echo "the test runner ended without a summary"; rm -f "$LOG.sum"; exit 1; fi
awk '{ print ($1 - $2 - $3 - $4) " passed, " ($2 + $3) " failed, " $4 " skipped" }' "$LOG.sum"
rm -f "$LOG.sum"
exit $rc
