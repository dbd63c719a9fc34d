#!/bin/sh
# Builds everything (the plug-ins, the AutoCAD stand-in with its native parts, the tests), then runs
# the tests under Mono and ends with a line "N passed, N failed, N skipped".
set -e
here=$(cd "$(dirname "$0")" && pwd)
dotnet build "$here/tests/ValnoLin.Tests.vbproj" -nologo -v q -clp:ErrorsOnly
cd "$here/tests/bin/Debug/net48"
set +e
MONO_IOMAP=all mono runner/xunit.console.exe ValnoLin.Tests.exe -parallel none -noshadow > xunit.log 2>&1
status=$?
set -e
cat xunit.log
sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/\1 \2 \3 \4/p' xunit.log | tail -1 |
  { read -r total errors failed skipped && echo "$((total - errors - failed - skipped)) passed, $((failed + errors)) failed, $skipped skipped"; }
exit $status
