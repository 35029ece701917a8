#!/usr/bin/env bash
# Starts projSDRMonitor here with the stand-ins from stubs/: under a virtual X server it opens the
# radio stand-in, waits for its window, runs the program, closes the stand-in and returns the
# program's exit code.
cd "$(dirname "$0")" || exit 1
[ -n "${START_IN_XVFB:-}" ] || START_IN_XVFB=1 exec xvfb-run -a "$0" "$@"
build=$(dotnet build -nologo -v q projSDRMonitor.sln) || { echo "$build"; exit 1; }
mono 'stubs\radio\bin\Debug\net48\SmartSDR.exe' &
radio=$!
for i in $(seq 100); do
  xwininfo -name 'Radio stand-in' >/dev/null 2>&1 && break
  sleep 0.1
done
mono src/bin/Debug/net48/projSDRMonitor.exe
status=$?
kill $radio
wait $radio 2>/dev/null
exit $status
