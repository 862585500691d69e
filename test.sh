#!/usr/bin/env bash
# Builds everything and runs the tests under Xvfb; prints "N passed, N failed".
set -uo pipefail
cd "$(dirname "$0")"
dotnet build tests/Tests.vbproj -nologo -v q -clp:ErrorsOnly || exit 1
dotnet build example/example.vbproj -nologo -v q -clp:ErrorsOnly || exit 1
runner="$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
out=$(mktemp)
for try in 1 2; do
  # A new HOME each run: Mono keeps the current user's registry under it.
  HOME=$(mktemp -d) timeout 1200 xvfb-run -a -s "-screen 0 1280x900x24" mono "$runner" tests/bin/Debug/net48/Tests.dll -noshadow 2>&1 | tee "$out"
  rc=${PIPESTATUS[0]}
  grep -q "Total:" "$out" && break
done
summary=$(grep -o "Total: [0-9]*, Errors: [0-9]*, Failed: [0-9]*" "$out" | tail -1)
total=$(echo "$summary" | sed 's/Total: \([0-9]*\).*/\1/')
failed=$(echo "$summary" | sed 's/.*Failed: \([0-9]*\)/\1/')
[ -n "$total" ] || { echo "0 passed, 1 failed"; exit 1; }
echo "$((total - failed)) passed, $failed failed"
exit $rc
