#!/bin/sh
# Stand-in game folder for the script-host stand-in: lays DEST from the mod's build output (002_FirstResponse/src/bin/Debug/net48).
# Usage: lay-game-folder.sh DEST   (OUT=folder overrides the build output it copies from)
# then: MONO_IOMAP=all mono DEST/ScriptHookDotNet.exe DEST
set -e
[ -n "$1" ] || { echo "usage: $0 DEST" >&2; exit 2; }
ROOT=$(cd "$(dirname "$0")/../.." && pwd)
OUT=${OUT:-$ROOT/002_FirstResponse/src/bin/Debug/net48}
DEST=$1
mkdir -p "$DEST/scripts"
cp "$OUT/FirstResponse.net.dll" "$OUT/FirstResponse.ini" "$DEST/scripts/"
[ ! -f "$OUT/FirstResponse.net.pdb" ] || cp "$OUT/FirstResponse.net.pdb" "$DEST/scripts/"
cp -R "$OUT/LCPDFR" "$DEST/scripts/"
cp "$OUT/ScriptHookDotNet.exe" "$DEST/ScriptHookDotNet.exe"
cp "$OUT/ScriptHookDotNet.exe" "$DEST/ScriptHookDotNet.asi"
for f in AdvancedHook.dll AdvancedHookManaged.dll; do cp "$OUT/$f" "$DEST/"; cp "$OUT/$f" "$DEST/scripts/"; done
[ -e "$DEST/Scripts" ] || ln -s scripts "$DEST/Scripts"
