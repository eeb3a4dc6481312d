#!/usr/bin/env bash
# Builds the plug-in, the stand-ins and the tests, then runs the tests under Mono with Xvfb.
set -euo pipefail
cd "$(dirname "$0")"
need=()
command -v mono >/dev/null || need+=(mono-complete)
command -v Xvfb >/dev/null || need+=(xvfb)
command -v xauth >/dev/null || need+=(xauth)
command -v sqlite3 >/dev/null || need+=(sqlite3)
if [ ${#need[@]} -gt 0 ]; then
  apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq "${need[@]}" >/dev/null
fi
dotnet build tests/TalbenorWorkloadModeller.Tests.vbproj -nologo -v q
export MONO_IOMAP=all
display=99
while [ -e /tmp/.X11-unix/X$display ] || [ -e /tmp/.X$display-lock ]; do display=$((display + 1)); done
Xvfb :$display -screen 0 1280x1024x24 >/dev/null 2>&1 &
xvfb_pid=$!
trap 'kill $xvfb_pid 2>/dev/null || true' EXIT
sleep 1
export DISPLAY=:$display
cd bin
# Mono can fail while finalising GDI+ objects after the run has ended, so the runner's own
# summary decides the result. A run that Mono aborts before its summary (a rare native crash) is
# made once more; a run that reports failures is not.
for attempt in 1 2; do
  mono xunit.console.exe TalbenorWorkloadModeller.Tests.dll -parallel none -noappdomain "$@" 2>&1 | tee ../bin/test-output.txt || true
  grep -Eq "Total: [0-9]+, Errors" ../bin/test-output.txt && break
done
grep -Eq "Total: [0-9]+, Errors: 0, Failed: 0" ../bin/test-output.txt
