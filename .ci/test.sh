#!/usr/bin/env bash
# Builds the whole solution and runs every test project under Mono (with Xvfb for the forms).
set -uo pipefail
cd "$(dirname "$0")/.."
dotnet build SubeSuite.slnx -c Debug -nologo -v q || exit 1
# The SQL Server stand-in (stubs/SqlServer) for 004's tests, on the port its data file and 004's SERVER use.
mkdir -p /tmp/sqlstandin
mono stubs/SqlServer/bin/Debug/net48/SqlServerStandIn.exe 14330 stubs/SqlServer/Datos.xml /tmp/sqlstandin/out.xml > /tmp/sqlstandin/log.txt 2>&1 &
standin=$!
trap 'kill $standin 2>/dev/null' EXIT
for i in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/14330) 2>/dev/null && break; sleep 0.2; done
# The SFTP server (Debian's OpenSSH on 127.0.0.1:22) with the user and folder 002's tests use.
bash .ci/sftp-setup.sh
runner=~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe
status=0; passed=0; failed=0
for dll in tests/*/bin/Debug/net48/*.Tests.dll; do
  echo "== $dll"
  # A runner copied beside the tests makes Application.StartupPath that folder (002 reads its files there).
  r="$runner"; [ -f "$(dirname "$dll")/xunit.console.exe" ] && r=./xunit.console.exe
  out=$(cd "$(dirname "$dll")" && MONO_IOMAP=all xvfb-run -a mono "$r" "$(basename "$dll")" 2>&1) || status=1
  echo "$out"
  read -r t e f s < <(echo "$out" | sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/\1 \2 \3 \4/p' | tail -1)
  [ -n "${t:-}" ] || { status=1; continue; }
  passed=$((passed + t - e - f - s)); failed=$((failed + e + f))
done
echo "tests: $passed passed, $failed failed"
exit $status
