#!/usr/bin/env bash
# Builds the whole solution and runs every test project under Mono (with Xvfb for the forms).
set -uo pipefail
cd "$(dirname "$0")/.."
dotnet build SubeSuite.slnx -c Debug -nologo -v q || exit 1
runner=~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe
status=0; passed=0; failed=0
for dll in tests/*/bin/Debug/net48/*.Tests.dll; do
  echo "== $dll"
  out=$(cd "$(dirname "$dll")" && MONO_IOMAP=all xvfb-run -a mono "$runner" "$(basename "$dll")" 2>&1) || status=1
  echo "$out"
  read -r t e f s < <(echo "$out" | sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/\1 \2 \3 \4/p' | tail -1)
  [ -n "${t:-}" ] || { status=1; continue; }
  passed=$((passed + t - e - f - s)); failed=$((failed + e + f))
done
echo "tests: $passed passed, $failed failed"
exit $status
