#!/usr/bin/env bash
# Builds the mod, lays a stand-in game folder (out/game) and runs the mod in the script-host stand-in.
# Commands are read from standard input (see README). Set http_proxy to reach the web-services stand-in.
set -e
cd "$(dirname "$0")"
dotnet build 002_FirstResponse/src/App.vbproj -nologo -v q -clp:ErrorsOnly >&2
rm -rf out/game && stubs/ScriptHookDotNet/lay-game-folder.sh out/game
export MONO_IOMAP=all ALSA_CONFIG_PATH="$PWD/stubs/ScriptHookDotNet/asound.conf"
exec mono out/game/ScriptHookDotNet.exe out/game
