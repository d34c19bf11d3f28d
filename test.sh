#!/usr/bin/env bash
# Builds the whole suite, starts the stand-ins the tests use, runs every test project under Mono
# and prints one closing line "N passed, N failed".
set -uo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all DOTNET_CLI_TELEMETRY_OPTOUT=1 DOTNET_NOLOGO=1
export PATH="$PWD/stubs/.tools:$PWD/stubs/SCCM:$PATH" COMSPEC="$PWD/stubs/CLI/cmd"
[ -x stubs/.tools/pwsh ] || dotnet tool install --tool-path stubs/.tools PowerShell --version 7.6.10 >/dev/null || { echo "0 passed, 1 failed"; exit 1; }
dotnet build PellelixSuite.slnx -v q -nologo || { echo "0 passed, 1 failed"; exit 1; }
bash stubs/SqlServer/start.sh || { echo "0 passed, 1 failed"; exit 1; }
bash stubs/SharePoint/start.sh || { echo "0 passed, 1 failed"; exit 1; }
bash stubs/AdminShares/start.sh localhost fs-01 || { echo "0 passed, 1 failed"; exit 1; }
bash stubs/CLI/start.sh . tests/CSharp.Tests/bin/Debug/net48 || { echo "0 passed, 1 failed"; exit 1; }
bash stubs/OpConsoleBridge/start.sh || { echo "0 passed, 1 failed"; exit 1; }
# The WinForms tests (007, 008) need a display: a private Xvfb on a free display unless one is set.
if [ -z "${DISPLAY:-}" ]; then
  xd=$(mktemp); Xvfb -displayfd 3 -screen 0 1024x768x24 -nolisten tcp 3>"$xd" 2>/dev/null & trap "kill $!" EXIT
  for _ in $(seq 50); do [ -s "$xd" ] && break; sleep 0.1; done; export DISPLAY=:$(cat "$xd")
fi
log=$(mktemp)
dotnet test PellelixSuite.slnx --no-build -nologo 2>&1 | tee "$log"
status=${PIPESTATUS[0]}
passed=$(grep -oE "Passed: +[0-9]+" "$log" | awk '{s+=$2} END {print s+0}')
failed=$(grep -oE "Failed: +[0-9]+" "$log" | awk '{s+=$2} END {print s+0}')
[ "$status" -ne 0 ] && [ "$failed" -eq 0 ] && failed=1
echo "$passed passed, $failed failed"
exit "$status"
