#!/usr/bin/env bash
# Stand-in for the registry value that IIS holds (IIS is not here): writes
# HKLM\SOFTWARE\Microsoft\INetStp\PathWWWRoot = FOLDER/wwwroot into Mono's machine registry; the
# cscript.exe stand-in keeps its list of websites in FOLDER.
set -e
dir=$(mkdir -p "${1:?usage: register.sh FOLDER}/wwwroot" && cd "$1" && pwd)
csharp -e "var k = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(@\"SOFTWARE\Microsoft\INetStp\"); k.SetValue(\"PathWWWRoot\", \"$dir/wwwroot\"); k.Close();"
