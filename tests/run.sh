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
# The test classes run in TEST_PROCESI runs side by side (one per core unless set), each class in
# its own Mono process. Run k has its own copy of each test folder (bin/Debug/net48-k beside the
# built one, which run 1 uses), its own temp folder and home, its own X displays and its own port
# for the web services stand-in, so that what one class writes never meets another's.
N=${TEST_PROCESI:-$(nproc)}
R=$(mktemp -d)
: > "$R/red"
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
  for k in $(seq 2 "$N"); do
    rm -rf "$proj/bin/Debug/net48-$k"
    cp -a "$proj/bin/Debug/net48" "$proj/bin/Debug/net48-$k"
    sed -i "s/127\.0\.0\.1:18080/127.0.0.1:$((18079 + k))/" "$proj/bin/Debug/net48-$k/xunit.console.exe.config"
  done
  for cls in $(grep -ho "^Public Class [A-Za-z0-9_]*Tests\b" "$proj"*.vb | awk '{print $3}'); do
    # TEST_KLASI="A B" runs only those test classes.
    [ -z "${TEST_KLASI:-}" ] || [[ " $TEST_KLASI " == *" $cls "* ]] || continue
    echo "$proj $name $cls" >> "$R/red"
  done
done
# A run that ends without xunit's summary (a native crash of Mono's graphics libraries: now and
# then libgdiplus frees a font's fontconfig data twice as the Font is finalized) is tried again, up to
# three runs in all; a process still running after 10 minutes (one that hangs in Mono's graphics
# code) is ended and tried again the same way (and Xvfb with it, should it not end). One that hangs on exit is ended
# 20 s after its summary. Mono's report of a native crash at times stops in an assertion of its own
# (threads.c) and the process then sits: 30 s after the report began, it is ended. The output goes to a file, and whatever a
# class's run started and left behind (a stand-in, socat, cupsd) is ended after it, so that nothing
# left running holds the run up or takes a later class's port.
Zavrsi() {
  local p
  for p in /proc/[0-9]*; do
    grep -qsxz "TEST_IZVRSUVANJE=$1" "$p/environ" && kill -9 "${p#/proc/}" 2>/dev/null
  done
}
Rabota() {
  local k=$1 proj name cls folder T0 T F E OUT try id pid pad kraj
  export TMPDIR="$R/tmp$k" HOME="$R/home$k"
  mkdir -p "$TMPDIR" "$HOME"
  folder=net48; [ "$k" -eq 1 ] || folder=net48-$k
  while read -r proj name cls < <(flock "$R/red.lock" sh -c 'head -1 "$1"; sed -i 1d "$1"' - "$R/red") && [ -n "$cls" ]; do
    T0=$SECONDS
    for try in 1 2 3; do
      id="$$-$k-$cls-$try"
      (cd "$proj/bin/Debug/$folder" && env TEST_IZVRSUVANJE="$id" timeout -k 10 630 xvfb-run -a -n $((100 * k)) timeout -k 10 600 mono xunit.console.exe "$name.dll" -noshadow -noappdomain -parallel none -class "$name.$cls" > "$R/$cls.out" 2>&1) &
      pid=$!; pad=0; kraj=0
      while kill -0 "$pid" 2>/dev/null; do
        sleep 1
        grep -q "Native Crash Reporting" "$R/$cls.out" && pad=$((pad + 1)) && [ "$pad" -ge 30 ] && Zavrsi "$id"
        grep -qE "Total: [0-9]+" "$R/$cls.out" && kraj=$((kraj + 1)) && [ "$kraj" -ge 20 ] && Zavrsi "$id"
      done
      wait "$pid"
      Zavrsi "$id"
      OUT=$(cat "$R/$cls.out")
      T=$(echo "$OUT" | grep -oE "Total: [0-9]+" | tail -1 | grep -oE "[0-9]+")
      [ -n "$T" ] && break
      { echo "$OUT" | grep -v "^\s*0x" | tail -15; echo "$name.$cls: no summary (run $try)"; } >> "$R/$cls.txt"
    done
    {
      echo "$OUT" | grep -E "\[FAIL\]|^\s+(Assert|System\.|[0-9]+ of [0-9]+|a-)" | head -40
      echo "$OUT" | grep -E "Total: " | tail -1
      echo "$cls: $((SECONDS - T0)) s"
    } >> "$R/$cls.txt"
    flock "$R/izlez" cat "$R/$cls.txt"
    F=$(echo "$OUT" | grep -oE "Failed: [0-9]+" | tail -1 | grep -oE "[0-9]+")
    E=$(echo "$OUT" | grep -oE "Errors: [0-9]+" | tail -1 | grep -oE "[0-9]+")
    [ -n "$T" ] || { T=0; F=0; E=1; }
    echo "$T $F $E" > "$R/$cls.rez"
  done
}
for k in $(seq 1 "$N"); do
  Rabota "$k" &
done
wait
PASS=0; FAIL=0
for f in "$R"/*.rez; do
  [ -f "$f" ] || continue
  read -r T F E < "$f"
  PASS=$((PASS + T - F)); FAIL=$((FAIL + F + E))
done
echo "$PASS passed, $FAIL failed"
echo "run time: $(((SECONDS - START) / 60)) min $(((SECONDS - START) % 60)) s"
[ "$FAIL" -eq 0 ] && [ "$PASS" -gt 0 ]
