#!/usr/bin/env bash
# Installs what the project needs on a clean Debian machine (Mono, Xvfb) and builds every part.
set -euo pipefail
cd "$(dirname "$0")/.."
if ! command -v mono >/dev/null || ! command -v xvfb-run >/dev/null; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y mono-complete xvfb xauth
fi
dotnet build Dormevo.slnx
