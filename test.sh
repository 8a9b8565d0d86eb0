#!/usr/bin/env bash
# Restores, builds and runs every test of the repository; ends with "N passed, N failed".
set -u
cd "$(dirname "$0")"
export MONO_IOMAP=all ALSA_CONFIG_PATH="$PWD/stubs/ScriptHookDotNet/asound.conf"
dotnet build FirstResponse.sln -nologo -v q -clp:ErrorsOnly || { echo "0 passed, 1 failed"; exit 1; }
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
mkdir -p out/results
# One virtual display for the tests that open windows.
if [ -z "${DISPLAY:-}" ]; then
  n=90; while [ -e /tmp/.X$n-lock ] || [ -e /tmp/.X11-unix/X$n ]; do n=$((n + 1)); done
  Xvfb :$n -screen 0 1280x1024x24 -nolisten tcp >/dev/null 2>&1 & xvfb=$!
  trap 'kill $xvfb' EXIT
  export DISPLAY=:$n
  for _ in $(seq 50); do [ -e /tmp/.X11-unix/X$n ] && break; sleep 0.2; done
fi
passed=0; failed=0; status=0
for dll in */tests/bin/Debug/net48/*.Tests.dll; do
  name=$(basename "$dll" .dll)
  (cd "$(dirname "$dll")" && mono "$runner" "$name.dll" -noshadow -xml "$OLDPWD/out/results/$name.xml") || status=1
  xml="out/results/$name.xml"
  if [ -f "$xml" ]; then
    p=$(grep -o '<assembly [^>]*' "$xml" | grep -o ' passed="[0-9]*"' | grep -o '[0-9]*' | awk '{s+=$1} END {print s+0}')
    f=$(grep -o '<assembly [^>]*' "$xml" | grep -o ' failed="[0-9]*"' | grep -o '[0-9]*' | awk '{s+=$1} END {print s+0}')
    passed=$((passed + ${p:-0})); failed=$((failed + ${f:-0}))
  else
    echo "$name: no results"; failed=$((failed + 1)); status=1
  fi
done
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ] && [ "$status" -eq 0 ]
