#!/usr/bin/env bash
# Starts the server side that scripts/install-server.sh set up: the SQL Server stand-in and the
# ASP.NET host serving the MeldaLix application at http://localhost:9096/MeldaLix/. Stops both on exit.
set -euo pipefail
cd "$(dirname "$0")/.."
run=$(cd "${DORMEVO_RUN:-run}" && pwd)
export MONO_IOMAP=all
dotnet stubs/sqlserver/bin/Debug/SqlServerStandIn.dll "$run/sqldata" &
server=$!
trap 'kill $server 2>/dev/null || true' EXIT
mono stubs/aspnet-host/bin/Debug/AspNetHost.exe "$run/site" 9096 /MeldaLix
