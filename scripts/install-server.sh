#!/usr/bin/env bash
# Sets the server side up once, as the product's Windows Installer package would (the package is
# not here): the registry values, the MeldaLix site folder, the database and website through the
# installer's DBCustomAction, and config.bin through DormevoTools' command line (the stand-in's
# connection string, this machine as the licensed web server). Folder: DORMEVO_RUN (default run/).
# DBCustomAction shows error boxes that are expected here (see README); without a display they are
# answered with Enter under Xvfb.
set -euo pipefail
cd "$(dirname "$0")/.."
bash scripts/setup.sh > /dev/null
run=$(mkdir -p "${DORMEVO_RUN:-run}" && cd "${DORMEVO_RUN:-run}" && pwd)
export MONO_IOMAP=all PATH="$PWD/stubs/iis:$PATH"
bash stubs/installer/register.sh "$run/server"
bash stubs/iis/register.sh "$run/iis"
site=$run/site
mkdir -p "$site/bin"
cp MeldaLix/EnterpriseServices.asmx MeldaLix/Global.asax MeldaLix/web.config "$site/"
cp MeldaLix/bin/*.dll InstallerAction/bin/Debug/InstallerAction.dll "$site/bin/"

server=""
if ! (echo > /dev/tcp/127.0.0.1/1433) 2>/dev/null; then
    dotnet stubs/sqlserver/bin/Debug/SqlServerStandIn.dll "$run/sqldata" > "$run/sqlserver.log" 2>&1 &
    server=$!
    trap 'kill $server 2>/dev/null || true' EXIT
    for _ in $(seq 100); do (echo > /dev/tcp/127.0.0.1/1433) 2>/dev/null && break; sleep 0.2; done
fi
install=(mono stubs/installutil/bin/Debug/InstallUtil.exe /dbname=Dormevo /sitename=MeldaLix /siteport=9096 /login=sa /password=standin "$site/bin/InstallerAction.dll")
tools=(mono Dormevo.Tools/bin/Debug/DormevoTools.exe dbserver:127.0.0.1 dbname:Dormevo dbuser:sa dbpwd:standin "webserver:$(hostname)")
if [ -n "${DISPLAY:-}" ]; then
    "${install[@]}"
    "${tools[@]}"
else
    xvfb-run -a bash -c 'while sleep 0.5; do xdotool key Return 2> /dev/null; done & trap "kill $!" EXIT; "$@"' _ bash -c "$(printf '%q ' "${install[@]}") && $(printf '%q ' "${tools[@]}")"
fi
echo "Server side installed in $run"
