#!/bin/bash
# Stands in for: the docking station on its FTDI USB-serial cable.
#  (a) socat makes a pseudo-terminal pair with stable links:
#        /tmp/ttyBRAVANIA          the program's end (the "COM port")
#        /tmp/ttyBRAVANIA-station  the simulator's end
#  (b) links a Windows port name, COM3, to the program's end in the folder the program runs in
#      ($BRAVANIA_COMDIR, else bin/ where start.sh runs it), and writes the registry entry the FTDI driver
#      would make (Mono's registry files):
#        HKLM\SYSTEM\CurrentControlSet\Enum\FTDIBUS\VID_0403+PID_6001+BRAV0001A\0000\Device Parameters
#        PortName = COM3
#  (c) runs the simulator (stubs/Station) on the other end, a BRAVANIA-6000 (default) or BRAVANIA-5.
# Runs in the foreground; on exit (or INT/TERM) it stops both and removes the entry again.
# Usage: stubs/station.sh [6000|5] [cradles]
# The program needs LD_PRELOAD=stubs/ptyshim/ptyshim.so (built here if missing) to open the pty.
# Dock / take out a detector while it runs:  echo "undock 2" > /tmp/ttyBRAVANIA-station.ctl
set -u
HERE="$(cd "$(dirname "$0")" && pwd)"
KIND="${1:-6000}"
SLOTS="${2:-3}"
PORT="${BRAVANIA_PORT:-/tmp/ttyBRAVANIA}"
SIMPORT="$PORT-station"
COM="${BRAVANIA_COMDIR:-$HERE/../bin}/COM3"
SHIM="$HERE/ptyshim/ptyshim.so"
STATION="$HERE/Station/bin/Station.exe"

[ -f "$SHIM" ] || cc -shared -fPIC -O2 -o "$SHIM" "$HERE/ptyshim/ptyshim.c" -ldl || exit 1
if [ ! -f "$STATION" ]; then
    dotnet build "$HERE/Station/Station.vbproj" -o "$HERE/Station/bin" -nologo -v q >&2 || exit 1
fi

SOCAT_PID=""; SIM_PID=""
cleanup() {
    trap - EXIT INT TERM
    [ -n "$SIM_PID" ] && kill "$SIM_PID" 2>/dev/null
    [ -n "$SOCAT_PID" ] && kill "$SOCAT_PID" 2>/dev/null
    wait 2>/dev/null
    mono "$STATION" --unregister >/dev/null 2>&1
    rm -f "$PORT" "$SIMPORT" "$SIMPORT.ctl" "$COM"
}
trap cleanup EXIT
trap 'exit 0' INT TERM

rm -f "$PORT" "$SIMPORT"
socat pty,raw,echo=0,link="$SIMPORT" pty,raw,echo=0,link="$PORT" &
SOCAT_PID=$!
for i in $(seq 50); do [ -e "$PORT" ] && [ -e "$SIMPORT" ] && break; sleep 0.1; done
[ -e "$PORT" ] || { echo "station.sh: socat made no pty" >&2; exit 1; }

ln -sfn "$PORT" "$COM"
mono "$STATION" --register COM3 || exit 1
mono "$STATION" "$SIMPORT" "$KIND" "$SLOTS" &
SIM_PID=$!
wait "$SIM_PID"
