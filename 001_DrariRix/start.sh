#!/usr/bin/env bash
# Starts DrariRix together with a printer stand-in of the model in Setting.ini: bash 001_DrariRix/start.sh [STATUS]
# STATUS is what the printer reports (default 0, ready).
set -eu
here=$(cd "$(dirname "$0")" && pwd)
dotnet build "$here/src/DrariRix.vbproj" -nologo -v q >/dev/null
dotnet build "$here/../stubs/Printer/Printer.vbproj" -nologo -v q >/dev/null
cd "$here/src/bin/Debug/net48"
gcc -shared -fPIC -O2 -o ptyfix.so "$here/../stubs/ptyfix.c" -ldl
model=$(sed -n 's/^U_Printer_kisyu=//p' Setting.ini)
mono "$here/../stubs/Printer/bin/Debug/net48/Printer.exe" "${model:-0}" "${1:-0}" &
printer=$!
trap 'kill $printer 2>/dev/null' EXIT
sleep 2
run=(env LD_PRELOAD="$PWD/ptyfix.so" MONO_IOMAP=all mono DrariRix.exe)
if [ -n "${DISPLAY:-}" ]; then "${run[@]}"; else
  # no display: a virtual one, with a window manager that tells windows when they are (de)activated
  xvfb-run -a -s "-screen 0 800x600x24" bash -c 'matchbox-window-manager -use_titlebar no & "$@"' run "${run[@]}"
fi
