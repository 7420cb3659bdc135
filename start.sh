#!/usr/bin/env bash
# Starts the program: installs the Debian packages it needs when missing (.ci/install), builds what is missing, starts the SQL Server stand-in on 127.0.0.1:1433 (data in .data/,
# AccDb created from 004_SysReports/db/schema.sql when new), runs SysReports.exe under Mono on the current display
# with the arguments given, and stops the stand-in when the program ends.
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all LANG=en_GB.UTF-8 DOTNET_CLI_TELEMETRY_OPTOUT=1
.ci/install
exe=004_SysReports/src/bin/Debug/net48/SysReports.exe
server=stubs/SqlServer/bin/Debug/net10.0/SqlServerStandIn.dll
if [ ! -f "$exe" ] || [ ! -f "$server" ]; then
  dotnet build stubs/SqlServer/SqlServer.csproj -nologo -v q
  dotnet build 004_SysReports/src/SysReports.vbproj -nologo -v q
fi
mkdir -p .data
dotnet "$server" --port 1433 --data .data --schema 004_SysReports/db/schema.sql > .data/sqlserver.log 2>&1 &
pid=$!
trap 'kill $pid 2>/dev/null || true' EXIT
for _ in $(seq 50); do (echo > /dev/tcp/127.0.0.1/1433) 2>/dev/null && break; sleep 0.2; done
cd "$(dirname "$exe")"
mono SysReports.exe "$@"
