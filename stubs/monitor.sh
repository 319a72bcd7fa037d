#!/usr/bin/env bash
# Stand-in for the serial line and its Modbus devices, and the monitor's start on it:
#   bash stubs/monitor.sh ID=VALUE,RESOLUTION[,FAULTBITS] ...   starts the monitor with those devices
#   bash stubs/monitor.sh test                                  runs the tests, which start their own
# It builds what is missing, joins a socat pty pair (the program's end linked at /dev/ttyACM0, the
# devices' end in DEVICE_LINE), and runs everything with the modemlines.c preload library, in a
# private mount namespace where each /dev/ttyS* is /dev/null, on Xvfb when no DISPLAY is set.
set -eu
here=$(cd "$(dirname "$0")" && pwd)
if [ "${1-}" != --in-namespace ]; then
  exec unshare -m bash "$0" --in-namespace "$@"
fi
shift
for port in /dev/ttyS*; do
  if [ -e "$port" ]; then mount --bind /dev/null "$port"; fi
done
mkdir -p "$here/bin"
if [ ! -f "$here/bin/modemlines.so" ]; then
  gcc -shared -fPIC -o "$here/bin/modemlines.so" "$here/modemlines.c" -ldl
fi
dotnet build -nologo -v q "$here/ModbusDevice.vbproj"
export DEVICE_PROGRAM="$here/bin/Debug/net48/ModbusDevice.exe"
export DEVICE_LINE=$(mktemp -u /tmp/modbus-line.XXXXXX)
socat pty,raw,echo=0,link=/dev/ttyACM0 pty,raw,echo=0,link="$DEVICE_LINE" &
pids=$!
trap 'kill $pids 2> /dev/null || true' EXIT
while [ ! -e "$DEVICE_LINE" ] || [ ! -e /dev/ttyACM0 ]; do sleep 0.1; done
export LD_PRELOAD="$here/bin/modemlines.so"
display=""
if [ -z "${DISPLAY-}" ]; then display="xvfb-run -a"; fi
if [ "${1-}" = test ]; then
  $display dotnet test "$here/../tests"
else
  dotnet build -nologo -v q "$here/../src/MULMODBUS.vbproj"
  mono "$DEVICE_PROGRAM" "$DEVICE_LINE" "$@" &
  pids="$pids $!"
  $display mono "$here/../src/bin/Debug/net48/MULMODBUS.exe"
fi
