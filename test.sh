#!/usr/bin/env bash
# Builds every part, the stand-ins and the tests, then runs all tests under Mono (xunit console, Xvfb).
# All test assemblies run in one app domain: under Mono the runner crashes (SIGSEGV) on a second assembly in its own domain.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build HART45DTM.slnx -nologo -v q
runner="$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
log=$(mktemp)
set +e
xvfb-run -a mono "$runner" out/*Tests.dll -noshadow -parallel none -appdomains denied 2>&1 | tee "$log"
rc=${PIPESTATUS[0]}
set -e
total=$(grep -oE 'Total: +[0-9]+' "$log" | awk '{s+=$2} END {print s+0}')
failed=$(grep -oE '(Failed|Errors): +[0-9]+' "$log" | awk '{s+=$2} END {print s+0}')
echo "$((total - failed)) passed, $failed failed"
[ "$total" -gt 0 ] || rc=1
exit $rc
