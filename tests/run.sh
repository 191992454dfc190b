#!/usr/bin/env bash
# Builds the program and its tests, then runs the tests under Mono on an X display.
set -euo pipefail
cd "$(dirname "$0")/.."
dotnet build tests/App.Tests.vbproj -nologo -v q
runner="$(find ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48 -name xunit.console.exe | head -n 1)"
export MONO_IOMAP=all
run() {
  timeout 600 xvfb-run -a mono "$runner" tests/bin/Debug/net48/App.Tests.dll -parallel none -noshadow | tee /tmp/app-tests.log
  return "${PIPESTATUS[0]}"
}
set +e
run
status=$?
if [ "$status" -eq 124 ]; then
  # Mono's file dialog can lock up when it closes while its thumbnail thread still runs.
  echo "The test run hung and was stopped; running it once more."
  run
  status=$?
fi
set -e
summary=$(grep -Eo 'Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+' /tmp/app-tests.log | tail -n 1)
total=$(echo "$summary" | sed -E 's/Total: ([0-9]+).*/\1/')
failed=$(echo "$summary" | sed -E 's/.*Errors: ([0-9]+), Failed: ([0-9]+)/\1+\2/' | bc)
echo "Tests: $((total - failed)) passed, $failed failed"
exit "$status"
