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
    licensenet) exec "${display[@]}" mono License.NET/bin/Debug/LicenseNET.exe "$@" ;;
    dormevotools)
        bash stubs/installer/register.sh "${DORMEVO_RUN:-run}/server"
        exec "${display[@]}" mono Dormevo.Tools/bin/Debug/DormevoTools.exe "$@" ;;
    client) exec "${display[@]}" mono WebServiceClientTest/bin/Debug/WebServiceClientTest.exe "$@" ;;
    client-cs) exec "${display[@]}" mono WebServiceClientTestCSharp/bin/Debug/WebServiceClientTestCSharp.exe "$@" ;;
    *) echo "unknown program: $program" >&2; exit 2 ;;
esac
