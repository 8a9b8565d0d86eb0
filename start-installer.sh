#!/usr/bin/env bash
# Builds the installer, lays down what Windows would hold (stubs/WindowsSetup, game folder out/GTAIV), starts the
# web-services stand-in (account cop / secret) and opens the installer's window (under Xvfb when there is no display).
# Afterwards the installed mod runs in the script-host stand-in with: ./start-installer.sh run
set -e
cd "$(dirname "$0")"
export MONO_IOMAP=all ALSA_CONFIG_PATH="$PWD/stubs/ScriptHookDotNet/asound.conf"
dotnet build 003_VelsaVanUI/src/VelsaVanUI.csproj -nologo -v q -clp:ErrorsOnly >&2
dotnet build stubs/WindowsSetup/WindowsSetup.csproj -nologo -v q -clp:ErrorsOnly >&2
dotnet build stubs/WebServices/WebServices.csproj -nologo -v q -clp:ErrorsOnly >&2
if [ "${1:-}" = run ]; then
  cp stubs/ScriptHookDotNet/bin/Debug/net48/ScriptHookDotNet.exe out/GTAIV/ScriptHookDotNet.asi
  exec mono stubs/ScriptHookDotNet/bin/Debug/net48/ScriptHookDotNet.exe out/GTAIV
fi
mono stubs/WindowsSetup/bin/Debug/net48/WindowsSetup.exe "$PWD/out/GTAIV"
mono stubs/WebServices/bin/Debug/net48/WebServices.exe --port 8642 --account cop:secret & server=$!
trap 'kill $server' EXIT
export http_proxy=http://127.0.0.1:8642
if [ -n "${DISPLAY:-}" ]; then mono 003_VelsaVanUI/src/bin/Debug/net48/VelsaVanUI.exe
else xvfb-run -a mono 003_VelsaVanUI/src/bin/Debug/net48/VelsaVanUI.exe; fi
