#!/usr/bin/env bash
# Installs, builds and runs every test (windows under Xvfb).
set -euo pipefail
cd "$(dirname "$0")/.."
bash scripts/setup.sh
export MONO_IOMAP=all
xvfb-run -a -s "-screen 0 1280x1024x24" dotnet test Dormevo.slnx --no-build
