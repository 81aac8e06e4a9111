#!/usr/bin/env bash
# Starts the M-Bus master on this machine, which has no serial port and no meter: a socat pty pair
# links COM1 beside the program to the meter stand-in, which answers as the meters of the given
# file (default stubs/meters.txt). Without a display the program runs under xvfb-run.
set -e
root=$(cd "$(dirname "$0")/.." && pwd)
meters=$(realpath "${1:-$root/stubs/meters.txt}")
dotnet build -nologo -v q "-clp:ErrorsOnly;NoSummary" "$root/src/App.vbproj"
dotnet build -nologo -v q "-clp:ErrorsOnly;NoSummary" "$root/stubs/MeterStandIn/MeterStandIn.vbproj"
cd "$root/src/bin/Debug/net48"
socat pty,raw,echo=0,link=COM1 pty,raw,echo=0,link=meter-port &
socat_pid=$!
trap 'kill $standin_pid $socat_pid 2>/dev/null' EXIT
while [ ! -e meter-port ]; do sleep 0.1; done
mono "$root/stubs/MeterStandIn/bin/Debug/net48/MeterStandIn.exe" meter-port "$meters" &
standin_pid=$!
export MONO_IOMAP=all
if [ -n "$DISPLAY" ]; then mono MBusMaster.exe; else xvfb-run -a mono MBusMaster.exe; fi
