#!/usr/bin/env bash
# Builds every project and runs every test project, one at a time (the net48 ones run under Mono and share one Xvfb display).
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all LANG=en_GB.UTF-8 DOTNET_CLI_TELEMETRY_OPTOUT=1
dotnet build EnterpriseApplications.sln -nologo -v q -clp:ErrorsOnly
log=$(mktemp)
status=0
xvfb-run -a dotnet test EnterpriseApplications.sln --no-build -nologo -m:1 --blame-hang-timeout 10m --blame-hang-dump-type none \
  | tee "$log" || status=$?
awk '/(Passed|Failed)!/ { for (i = 1; i <= NF; i++) { if ($i == "Passed:") p += $(i+1); if ($i == "Failed:") f += $(i+1) } }
     END { printf "%d passed, %d failed\n", p, f }' FS='[ ,]+' "$log"
rm -f "$log"
exit $status
