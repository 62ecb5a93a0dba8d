#!/usr/bin/env bash
# Installs, builds, sets the server side up in a temporary folder, starts it (SQL Server stand-in,
# ASP.NET host) and runs every test project in turn (windows under Xvfb). Arguments go to dotnet test.
set -euo pipefail
cd "$(dirname "$0")/.."
bash scripts/setup.sh
export MONO_IOMAP=all PATH="$PWD/stubs/iis:$PATH" DORMEVO_RUN
DORMEVO_RUN=$(mktemp -d)
bash scripts/install-server.sh
setsid bash scripts/start-server.sh > "$DORMEVO_RUN/server.log" 2>&1 &
server=$!
trap 'kill -- -$server 2>/dev/null || true; sleep 1; rm -rf "$DORMEVO_RUN"' EXIT
for _ in $(seq 150); do curl -sf -o /dev/null "http://localhost:9096/MeldaLix/EnterpriseServices.asmx?WSDL" && break; sleep 0.2; done
for project in tests/CSharp.Tests/CSharp.Tests.csproj tests/VisualBasic.Tests/VisualBasic.Tests.vbproj; do
    xvfb-run -a -s "-screen 0 1280x1024x24" dotnet test "$project" --no-build "$@"
done
