#!/usr/bin/env bash
# Builds both programs, the ECU stand-in and the tests, runs the tests under Mono (needs DISPLAY),
# and prints "N passed, N failed". Exits non-zero when a build fails or a test fails.
set -u
cd "$(dirname "$0")"
export MONO_IOMAP=all
for p in 001_calsaVex/src/calsaVex.vbproj 002_garraLio/src/garraLio.vbproj stubs/ecu/ecu.vbproj \
         tests/calsaVex.Tests/calsaVex.Tests.vbproj tests/garraLio.Tests/garraLio.Tests.vbproj; do
  dotnet build "$p" -nologo -v q || { echo "build failed: $p"; echo "0 passed, 1 failed"; exit 1; }
done
runner=~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
passed=0; failed=0
for dll in tests/calsaVex.Tests/bin/Debug/net48/calsaVex.Tests.dll tests/garraLio.Tests/bin/Debug/net48/garraLio.Tests.dll; do
  out=$(timeout 900 mono "$runner" "$dll" -nologo -noappdomain -parallel none 2>&1); code=$?
  echo "$out"
  line=$(echo "$out" | grep -E "Total: [0-9]+" | tail -1)
  t=$(echo "$line" | sed -E 's/.*Total: ([0-9]+).*/\1/'); f=$(echo "$line" | sed -E 's/.*Failed: ([0-9]+).*/\1/')
  e=$(echo "$line" | sed -E 's/.*Errors: ([0-9]+).*/\1/'); s=$(echo "$line" | sed -E 's/.*Skipped: ([0-9]+).*/\1/')
  if [ -z "$line" ]; then failed=$((failed+1)); continue; fi
  passed=$((passed+t-f-e-s)); failed=$((failed+f+e))
  # Mono may still fail in a form's finalizer after the summary; the summary holds the results.
  [ $code -ne 0 ] && echo "(runner exit code $code after its summary)"
done
echo "$passed passed, $failed failed"
[ $failed -eq 0 ]
