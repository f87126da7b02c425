#!/usr/bin/env bash
# Starts DockingPC2 here the way a user would, with what it needs from stubs/:
# a display (Xvfb when none is set), the PDF printer (CUPS with cups-pdf, pages in ~/PDF/),
# the docking-station simulator on a pseudo-terminal with the FTDI registry entry, then the program.
# What it started is stopped when the program exits.  Usage: bash start.sh [6000|5] [cradles]
set -u
cd "$(dirname "$0")"
ROOT=$PWD
PIDS=()
cleanup() { for p in "${PIDS[@]}"; do kill "$p" 2>/dev/null; done; wait 2>/dev/null; }
trap cleanup EXIT
trap 'exit 0' INT TERM

[ -f bin/DockingPC2.exe ] || dotnet build src/DockingPC2.vbproj -nologo -v q -clp:ErrorsOnly || exit 1
[ -f stubs/Station/bin/Station.exe ] || dotnet build stubs/Station/Station.vbproj -nologo -v q -clp:ErrorsOnly || exit 1

if [ -z "${DISPLAY:-}" ]; then
    for n in $(seq 90 99); do [ -e /tmp/.X11-unix/X$n ] || break; done
    Xvfb :$n -screen 0 1280x1024x24 -nolisten tcp & PIDS+=($!)
    export DISPLAY=:$n
    for i in $(seq 50); do [ -e /tmp/.X11-unix/X$n ] && break; sleep 0.1; done
fi

if ! pgrep -x cupsd >/dev/null; then
    cupsd -f & PIDS+=($!)
    for i in $(seq 50); do lpstat -r >/dev/null 2>&1 && break; sleep 0.1; done
fi
lpstat -p PDF >/dev/null 2>&1 || lpadmin -p PDF -v cups-pdf:/ -E -P /usr/share/ppd/cups-pdf/CUPS-PDF_opt.ppd 2>/dev/null
lpoptions -d PDF >/dev/null

bash stubs/station.sh "${1:-6000}" "${2:-3}" & PIDS+=($!)
for i in $(seq 100); do [ -e /tmp/ttyBRAVANIA ] && break; sleep 0.1; done

cd bin
MONO_IOMAP=all LD_PRELOAD="$ROOT/stubs/ptyshim/ptyshim.so" mono DockingPC2.exe
