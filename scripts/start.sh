#!/usr/bin/env bash
# Starts one program: scripts/start.sh licensenet | dormevotools | client | client-cs [ARGUMENTS...]
set -euo pipefail
cd "$(dirname "$0")/.."
bash scripts/setup.sh > /dev/null
export MONO_IOMAP=all
display=()
[ -n "${DISPLAY:-}" ] || display=(xvfb-run -a)
program=${1:?usage: scripts/start.sh licensenet|dormevotools|client|client-cs [ARGUMENTS...]}
shift
case "$program" in
    licensenet) exec "${display[@]}" mono 004_LicenseNET/src/bin/Debug/LicenseNET.exe "$@" ;;
    dormevotools)
        bash stubs/installer/register.sh "${DORMEVO_RUN:-run}/server"
        exec "${display[@]}" mono 003_DormevoTools/src/bin/Debug/DormevoTools.exe "$@" ;;
    client) exec "${display[@]}" mono 001_WebServiceClientTest/src/bin/Debug/WebServiceClientTest.exe "$@" ;;
    client-cs) exec "${display[@]}" mono 010_WebServiceClientTestCSharp/src/bin/Debug/WebServiceClientTestCSharp.exe "$@" ;;
    *) echo "unknown program: $program" >&2; exit 2 ;;
esac
