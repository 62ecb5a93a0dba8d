#!/usr/bin/env bash
# Stand-in for the registry entry that the product's Windows Installer package writes (the package
# is not here): HKLM\SOFTWARE\Dormevo\WebServices\Install\DestinationPath, in Mono's machine
# registry, pointing at the folder given (created if missing).
set -e
dir=$(mkdir -p "${1:?usage: register.sh FOLDER}" && cd "$1" && pwd)
csharp -e "var k = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(@\"SOFTWARE\Dormevo\WebServices\Install\"); k.SetValue(\"DestinationPath\", \"$dir\"); k.Close();"
