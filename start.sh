#!/usr/bin/env bash
# Starts UnitMaster with what it needs: the Core server stand-in (port 8731), the Zebra printer
# stand-in (port 9100, labels appended to labels.zpl), then the program under Mono, on the user's
# display or on Xvfb when there is none. The scanner stand-in listens on CORESCANNER_PORT (9250).
set -u
cd "$(dirname "$0")"
need=""
command -v mono >/dev/null 2>&1 || need="$need mono-complete"
command -v Xvfb >/dev/null 2>&1 || need="$need xvfb"
[ -n "$need" ] && { apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $need >/dev/null; }
dotnet build UnitMaster.slnx -nologo -v q || exit 1
export MONO_IOMAP=all CORESCANNER_PORT=${CORESCANNER_PORT:-9250}
pids=""
trap 'kill $pids 2>/dev/null' EXIT
trap 'exit 130' INT TERM
mono stubs/CoreService/bin/Debug/net48/CoreService.exe --port 8731 > core.log 2>&1 & pids="$pids $!"
mono stubs/ZebraPrinter/bin/Debug/net48/ZebraPrinter.exe --port 9100 --out labels.zpl > printer.log 2>&1 & pids="$pids $!"
if [ -z "${DISPLAY:-}" ]; then
  Xvfb :90 -screen 0 1600x1000x24 >/dev/null 2>&1 & pids="$pids $!"
  export DISPLAY=:90
  echo "No display: UnitMaster runs on Xvfb $DISPLAY (screenshot: import -display :90 -window root shot.png)"
fi
for i in $(seq 50); do grep -q listening core.log 2>/dev/null && grep -q listening printer.log 2>/dev/null && break; sleep 0.2; done
mono GalriTec.Velvalin.UnitMaster/src/bin/Debug/net48/UnitMaster.exe
