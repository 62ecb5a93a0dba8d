#!/usr/bin/env bash
# Builds and runs scripts/example.cs (the SQL Server stand-in must be running on 127.0.0.1:1433).
set -euo pipefail
cd "$(dirname "$0")/.."
bin=Dormevo.Controls/bin/Debug
cp InstallerAction/bin/Debug/InstallerAction.dll "$bin/"
mcs -out:"$bin/Example.exe" -r:System.Data -r:"$bin/Dormevo.Controls.dll" -r:"$bin/InstallerAction.dll" scripts/example.cs
mono "$bin/Example.exe"
