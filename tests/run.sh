#!/usr/bin/env bash
# Builds everything and runs the tests under Mono on a virtual display; ends with "N passed, N failed".
set -eu
cd "$(dirname "$0")/.."
dotnet build tests/Tests.vbproj -nologo -v q
out=tests/bin/Debug/net48
gcc -shared -fPIC -O2 -Wall -o "$out/ptyfix.so" stubs/ptyfix.c -ldl
runner="$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
status=0
# a window manager tells the windows when they are activated and deactivated
xvfb-run -a -s "-screen 0 800x600x24" bash -c 'matchbox-window-manager -use_titlebar no & "$@"' run \
  env LD_PRELOAD="$PWD/$out/ptyfix.so" MONO_IOMAP=all \
  mono "$runner" "$out/Tests.dll" -noshadow -xml "$out/results.xml" "$@" || status=$?
total=$(grep -o 'total="[0-9]*"' "$out/results.xml" | head -1 | tr -dc 0-9)
failed=$(grep -o 'failed="[0-9]*"' "$out/results.xml" | head -1 | tr -dc 0-9)
skipped=$(grep -o 'skipped="[0-9]*"' "$out/results.xml" | head -1 | tr -dc 0-9)
echo "$((total - failed - skipped)) passed, $failed failed, $skipped skipped"
exit $status
