#!/usr/bin/env bash
# Builds every project in the solution, then runs every test assembly (projects named *.Tests,
# under a folder named tests) with the xunit console runner under Mono. Exits non-zero when a
# build or a test fails.
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build PosLink.slnx -nologo -v q
runner="$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
# WinForms tests need a display: without one, the runner runs under Xvfb (a screen the till's layout fits).
xvfb=(); [ -n "${DISPLAY:-}" ] || xvfb=(xvfb-run -a -s "-screen 0 1280x1024x24")
status=0
found=0
log=$(mktemp)
out=$(mktemp)
failed='\[FAIL\]|\[FATAL ERROR\]|Cleanup Failure|Failed: [1-9]|Errors: [1-9]'
for dll in $(find . -path '*/tests/*/bin/Debug/*.Tests.dll' -not -path '*/obj/*' | sort); do
  found=1
  echo "== $dll"
  # libgdiplus can free a font twice as Mono's finalizer thread deletes it ("double free or corruption" under
  # GdipDeleteFont): Mono reports a native crash, then the runner hangs or the form's thread stops answering. Each run
  # has 15 minutes (003's take 6); one that Mono reports crashed, or that ran out of time, before all its tests passed
  # is run again, up to three runs in all.
  for attempt in 1 2 3; do
    rc=0
    "${xvfb[@]}" timeout -k 30 900 mono "$runner" "$dll" -noshadow | tee "$out" || rc=$?
    if [ "$attempt" != 3 ] && { [ "$rc" = 124 ] || [ "$rc" = 137 ] || grep -q 'Native Crash Reporting' "$out"; } &&
       { ! grep -q '^  Finished: ' "$out" || grep -qE "$failed" "$out"; }; then
      echo "== $dll again: Mono crashed or the run ran out of time (exit $rc)"
      continue
    fi
    break
  done
  cat "$out" >> "$log"
  # Mono can die as the tests' domain is unloaded, after the runner printed "Finished" and before its summary: that
  # exit fails the run only when a test failed or erred (the runner printed that before "Finished") or none finished.
  if [ "$rc" != 0 ] && grep -q '^  Finished: ' "$out" && ! grep -qE "$failed" "$out"; then
    echo "mono exited with $rc after all of $(basename "$dll")'s tests finished, none failed (its count is not in the closing line)"
  elif [ "$rc" != 0 ]; then
    status=1
    grep -q 'TEST EXECUTION SUMMARY' "$out" || echo "mono exited with $rc before $(basename "$dll")'s summary"
  fi
done
[ "$found" = 1 ] || { echo "no test assembly found"; exit 1; }
# One closing line for all assemblies: "N passed, N failed".
grep -oE 'Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+, Skipped: [0-9]+' "$log" |
  awk -F'[:,] *' '{t+=$2; e+=$4; f+=$6; s+=$8} END {printf "%d passed, %d failed, %d skipped\n", t-e-f-s, e+f, s}'
rm -f "$log" "$out"
exit $status
