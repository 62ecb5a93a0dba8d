#!/usr/bin/env bash
# Installs what the project needs on a clean Debian machine (Mono, Xvfb, xdotool) and builds every part.
set -euo pipefail
cd "$(dirname "$0")/.."
if ! command -v mono >/dev/null || ! command -v xvfb-run >/dev/null || ! command -v xdotool >/dev/null; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y mono-complete xvfb xauth xdotool
fi
dotnet build Dormevo.slnx
