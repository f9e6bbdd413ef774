#!/usr/bin/env bash
# Starts Mod Queue Manager with the stand-ins of stubs/:  ./run.sh [instance 1-4]
# The working folder is work/ (or $QMAN_WORK): its spool/ holds the print queues (PowerRIP and
# the nozzle-check queue R1800 are made unless they exist), COM200 is the program's end of the
# serial link, base.log the base stand-in's log, C:/qman/ the program's log and counters.
# "echo 210 > work/base.in" makes the base answer its next status poll with 210.
set -e
root=$(cd "$(dirname "$0")" && pwd)
work=${QMAN_WORK:-$root/work}
dotnet build -v q -nologo "$root/src/ModPrinterUtility.vbproj" >/dev/null
dotnet build -v q -nologo "$root/stubs/BaseUnit/BaseUnit.vbproj" >/dev/null
mkdir -p "$work/spool/PowerRIP" "$work/spool/R1800"
cd "$work"
rm -f COM200 base.pty
socat pty,raw,echo=0,link=COM200 pty,raw,echo=0,link=base.pty &
socat_pid=$!
trap 'kill $socat_pid $base_pid 2>/dev/null' EXIT
while [ ! -e base.pty ] || [ ! -e COM200 ]; do sleep 0.1; done
[ -p base.in ] || mkfifo base.in
mono "$root/stubs/BaseUnit/bin/Debug/net48/BaseUnit.exe" base.pty base.log <>base.in &
base_pid=$!
export MONO_IOMAP=all
if [ -n "$DISPLAY" ]; then
  mono "$root/src/bin/Debug/net48/ModPrinterUtility.exe" "$@"
else
  xvfb-run -a mono "$root/src/bin/Debug/net48/ModPrinterUtility.exe" "$@"
fi
