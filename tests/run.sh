#!/bin/bash
# Builds everything (WTrg.slnx) and runs every test project under Mono; ends with "N passed, N failed".
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
LOG=$(mktemp)
dotnet build WTrg.slnx -nologo -v:q -clp:NoSummary > "$LOG" 2>&1
ERRS=$(grep -E ": error " "$LOG" | sort -u)
if [ -f .ci/wtrgp-errors ]; then
  # While WTrgP does not compile: its error count may not rise above the recorded one, and its
  # tests wait for a clean build; every other project must build clean.
  N=$(echo "$ERRS" | grep -c "002_WTrgP/src/.*error BC")
  echo "WTrgP errors: $N (recorded: $(cat .ci/wtrgp-errors))"
  OTHER=$(echo "$ERRS" | grep -v "002_WTrgP/src/WTrgP.vbproj\]$" | grep -v "WTrgP.Tests" | grep -c "error")
  [ "$N" -le "$(cat .ci/wtrgp-errors)" ] || { echo "WTrgP error count rose"; exit 1; }
else
  OTHER=$(echo "$ERRS" | grep -c "error")
fi
[ "$OTHER" -eq 0 ] || { echo "$ERRS" | grep -v "002_WTrgP/src/WTrgP.vbproj\]$" | head -50; echo "build failed"; exit 1; }
XUNIT=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe)
PASS=0; FAIL=0
for dll in tests/*/bin/Debug/net48/*.Tests.dll; do
  [ -f "$dll" ] || continue
  OUT=$(cd "$(dirname "$dll")" && xvfb-run -a mono "$XUNIT" "$(basename "$dll")" -noshadow 2>&1)
  echo "$OUT" | tail -20
  T=$(echo "$OUT" | grep -oE "Total: [0-9]+" | tail -1 | grep -oE "[0-9]+")
  F=$(echo "$OUT" | grep -oE "Failed: [0-9]+" | tail -1 | grep -oE "[0-9]+")
  E=$(echo "$OUT" | grep -oE "Errors: [0-9]+" | tail -1 | grep -oE "[0-9]+")
  [ -n "$T" ] || { T=0; F=0; E=1; }
  PASS=$((PASS + T - F)); FAIL=$((FAIL + F + E))
done
echo "$PASS passed, $FAIL failed"
[ "$FAIL" -eq 0 ] && [ "$PASS" -gt 0 ]
