#!/usr/bin/env bash
# Builds the whole suite into install/Bin and runs the tests under Mono.
#   ./build.sh                 build everything, run every test project
#   ./build.sh LandaVik.Tests  build everything, run only the named test project(s)
set -u
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build ECT.sln -c Release -nologo -v q -clp:ErrorsOnly || { echo "BUILD FAILED"; echo "0 passed, 1 failed"; exit 1; }
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe 2>/dev/null | head -1)
[ -n "$runner" ] || { echo "xunit.console.exe not restored"; exit 1; }
projects=("$@")
[ ${#projects[@]} -gt 0 ] || projects=($(ls -d tests/*.Tests | xargs -n1 basename))
passed=0; failed=0
rm -rf tests/results
mkdir -p tests/results/home
# Forms tests need a display: the one given, else one private Xvfb for the whole run (it picks a free
# display itself; a new server per test project could take the number of the one just ended). -noreset: by
# default Xvfb resets when its last client leaves, and a program connecting during that reset (a test project's
# agent as the last one ended) gets no display.
if [ -z "${DISPLAY:-}" ] && command -v Xvfb >/dev/null; then
  Xvfb -displayfd 3 -screen 0 1280x1024x24 -nolisten tcp -noreset 3>tests/results/display >/dev/null 2>&1 &
  xvfb=$!
  trap 'kill $xvfb' EXIT
  for i in $(seq 300); do [ -s tests/results/display ] && break; sleep 0.1; done
  export DISPLAY=:$(cat tests/results/display)
fi
# The tests keep the registry (machine and user) and the user's folders inside this checkout.
export MONO_REGISTRY_PATH="$PWD/tests/results/registry"
runhome="$PWD/tests/results/home"
# and their temporary files and IPC sockets (Mono puts an IpcChannel's socket in TMPDIR), apart from other checkouts.
export TMPDIR="$PWD/tests/results/tmp"
mkdir -p "$TMPDIR"
# What a test project started and left running (the agent, a tool program, a service) ends with it: it would
# keep the run's output open after the last test.
leftovers() { for e in /proc/[0-9]*/environ; do grep -qaz "^TMPDIR=$TMPDIR\$" "$e" 2>/dev/null && kill -9 "$(basename "$(dirname "$e")")" 2>/dev/null; done; }
for p in "${projects[@]}"; do
  dll="tests/$p/bin/$p.dll"
  [ -f "$dll" ] || { echo "missing $dll"; failed=$((failed+1)); continue; }
  xml="tests/results/$p.xml"
  # A runner that does not end (a thread of the code left waiting on a window) is ended after 10 minutes (the device editor's tests take close to 5);
  # the results it wrote still count. A project in which a program it starts could not open the display, or
  # whose runner Mono aborted before it wrote its results (a native crash: heap corruption found freeing a
  # font, in libgdiplus/fontconfig, seen in MelriZa.Tests about one run in twenty), runs again, three times at most.
  for attempt in 1 2 3; do
    rm -f "$xml"
    HOME="$runhome" timeout -k 10 600 mono "$runner" "$dll" -noappdomain -parallel none -xml "$xml" >"tests/results/$p.log" 2>&1
    leftovers
    cat "tests/results/$p.log"
    grep -q "Could not open display" "tests/results/$p.log" ||
      { grep -q "Native Crash Reporting" "tests/results/$p.log" && [ ! -f "$xml" ]; } || break
  done
  if [ -f "$xml" ]; then
    t=$(grep -o '<assembly [^>]*' "$xml" | grep -o ' passed="[0-9]*"' | grep -o '[0-9]*' | head -1)
    f=$(grep -o '<assembly [^>]*' "$xml" | grep -o ' failed="[0-9]*"' | grep -o '[0-9]*' | head -1)
    e=$(grep -o '<assembly [^>]*' "$xml" | grep -o ' errors="[0-9]*"' | grep -o '[0-9]*' | head -1)
    passed=$((passed+${t:-0})); failed=$((failed+${f:-0}+${e:-0}))
  else
    echo "$p: the runner wrote no result"; failed=$((failed+1))
  fi
done
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ]
