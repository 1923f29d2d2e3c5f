#!/bin/bash
# Builds everything (WTrg.slnx) and runs every test project under Mono; ends with "N passed, N failed"
# and the run's time. Each class's line of totals is followed by its time in seconds.
cd "$(dirname "$0")/.."
START=$SECONDS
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
# Each test class runs in its own Mono process, one after another. A run that ends without
# xunit's summary (a native crash of Mono's graphics libraries) is tried once more; a process
# still running after 5 minutes (one that hangs on exit after its summary, or in Mono's graphics
# code) is ended and tried once more; no class takes more than two minutes.
for proj in tests/*/; do
  name=$(basename "$proj")
  dll="$proj/bin/Debug/net48/$name.dll"
  [ -f "$dll" ] || continue
  # The runner runs beside the tests with -noappdomain, so the process's .config is its own: it
  # gets the program's appSettings too (App.config: the web services on this machine), and an
  # exception on Mono's finalizer thread (its GDI+ failing to lay out a finalized owner form) no
  # longer ends the process.
  cp "$(dirname "$XUNIT")"/*.dll "$XUNIT" "$(dirname "$dll")/"
  python3 - "$XUNIT.config" 002_WTrgP/src/App.config > "$(dirname "$dll")/xunit.console.exe.config" <<'PY'
import re, sys
runner = open(sys.argv[1], encoding="utf-8-sig").read()
settings = re.search(r"<appSettings>.*?</appSettings>", open(sys.argv[2], encoding="utf-8-sig").read(), re.S).group(0)
runner = runner.replace("<runtime>", "<runtime>\n    <legacyUnhandledExceptionPolicy enabled=\"1\" />")
print(runner.replace("</configuration>", "  " + settings + "\n</configuration>"))
PY
  for cls in $(grep -ho "^Public Class [A-Za-z0-9_]*Tests\b" "$proj"*.vb | awk '{print $3}'); do
    # TEST_KLASI="A B" runs only those test classes.
    [ -z "${TEST_KLASI:-}" ] || [[ " $TEST_KLASI " == *" $cls "* ]] || continue
    T0=$SECONDS
    for try in 1 2; do
      OUT=$(cd "$(dirname "$dll")" && xvfb-run -a timeout -k 10 300 mono xunit.console.exe "$name.dll" -noshadow -noappdomain -parallel none -class "$name.$cls" 2>&1)
      T=$(echo "$OUT" | grep -oE "Total: [0-9]+" | tail -1 | grep -oE "[0-9]+")
      [ -n "$T" ] && break
      echo "$OUT" | grep -v "^\s*0x" | tail -15
      echo "$name.$cls: no summary (run $try)"
    done
    echo "$OUT" | grep -E "\[FAIL\]|^\s+(Assert|System\.|[0-9]+ of [0-9]+|a-)" | head -40
    echo "$OUT" | grep -E "Total: " | tail -1
    echo "$cls: $((SECONDS - T0)) s"
    F=$(echo "$OUT" | grep -oE "Failed: [0-9]+" | tail -1 | grep -oE "[0-9]+")
    E=$(echo "$OUT" | grep -oE "Errors: [0-9]+" | tail -1 | grep -oE "[0-9]+")
    [ -n "$T" ] || { T=0; F=0; E=1; }
    PASS=$((PASS + T - F)); FAIL=$((FAIL + F + E))
  done
done
echo "$PASS passed, $FAIL failed"
echo "run time: $(((SECONDS - START) / 60)) min $(((SECONDS - START) % 60)) s"
[ "$FAIL" -eq 0 ] && [ "$PASS" -gt 0 ]
