#!/usr/bin/env bash
# Installs, builds and runs every test (windows under Xvfb), with the SQL Server stand-in running.
set -euo pipefail
cd "$(dirname "$0")/.."
bash scripts/setup.sh
export MONO_IOMAP=all PATH="$PWD/stubs/iis:$PATH"
data=$(mktemp -d)
dotnet stubs/sqlserver/bin/Debug/SqlServerStandIn.dll "$data" > "$data.log" 2>&1 &
server=$!
trap 'kill $server 2>/dev/null || true; rm -rf "$data" "$data.log"' EXIT
bash stubs/iis/register.sh "$data/iis"
for _ in $(seq 100); do (echo > /dev/tcp/127.0.0.1/1433) 2>/dev/null && break; sleep 0.2; done
xvfb-run -a -s "-screen 0 1280x1024x24" dotnet test Dormevo.slnx --no-build "$@"
