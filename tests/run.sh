#!/usr/bin/env bash
# Builds the solution and runs every test under Mono (Xvfb when there is no display); the last
# line is "N passed, N failed".
set -u
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
dotnet build UnitMaster.slnx -nologo -v q || { echo "0 passed, 1 failed"; exit 1; }
if [ -z "${DISPLAY:-}" ]; then
  d=97
  while [ -e /tmp/.X$d-lock ]; do d=$((d + 1)); done
  Xvfb :$d -screen 0 1600x1000x24 >/dev/null 2>&1 &
  xvfb=$!
  export DISPLAY=:$d
  sleep 1
fi
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
result=$(mktemp)
mono "$runner" tests/bin/Debug/net48/UnitMaster.Tests.dll -noshadow -xml "$result"
[ -n "${xvfb:-}" ] && kill "$xvfb" 2>/dev/null
passed=$(grep -o 'passed="[0-9]*"' "$result" | head -1 | tr -dc 0-9)
failed=$(grep -o 'failed="[0-9]*"' "$result" | head -1 | tr -dc 0-9)
errors=$(grep -o 'errors="[0-9]*"' "$result" | head -1 | tr -dc 0-9)
failed=$(( ${failed:-1} + ${errors:-0} ))
echo "${passed:-0} passed, ${failed} failed"
[ "$failed" -eq 0 ]
