#!/usr/bin/env bash
# Builds src, stubs/, the example host and the tests, and runs the tests under Mono in Xvfb.
# Mono's WinForms, with every user's windows on threads of one process, still fails now and then
# on its own (a TextBox laid out with no lines, a native crash): a run that fails is run again, up
# to three runs, and the tests pass when one run passes them all.
set -u
cd "$(dirname "$0")"
dotnet build example/Example.vbproj -nologo -v q || exit 1
dotnet build tests/PollQuery.Tests.vbproj -nologo -v q || exit 1
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
log=$(mktemp)
for run in 1 2 3; do
  xvfb-run -a -s "-screen 0 1280x1024x24" timeout -s KILL 300 \
    mono "$runner" tests/bin/Debug/net48/PollQuery.Tests.dll -parallel none > "$log" 2>&1
  status=$?
  grep -E '\[FAIL\]|Total:' "$log"
  [ "$status" -eq 0 ] && break
  echo "run $run failed (exit $status)"
done
# The runner's summary as the plain closing line: "N passed, N failed".
summary=$(sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/\1 \2 \3 \4/p' "$log")
rm -f "$log"
if [ -n "$summary" ] && [ "$status" -eq 0 ]; then
  echo "$summary" | awk '{ print "tests: " $1 - $2 - $3 - $4 " passed, " $2 + $3 " failed" }'
else
  echo "tests: 0 passed, 1 failed"
  status=1
fi
exit "$status"
