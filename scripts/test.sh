#!/usr/bin/env bash
# Builds everything, starts PostgreSQL and the SQL Server stand-in, creates the schema, and runs every
# test project under Mono with xunit's console runner. Last line: "Tests: N passed, N failed".
set -uo pipefail
cd "$(dirname "$0")/.."
bash scripts/setup.sh || exit 1
runner="$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
passed=0; failed=0; rc=0
for dll in tests/*/bin/Debug/*Tests.dll; do
  # -parallel none and a time limit: xunit's console runner under Mono now and then hangs (known), and only a
  # run that hangs is started once more.
  for try in 1 2; do
    out=$(timeout -k 10 180 mono "$runner" "$dll" -noshadow -parallel none 2>&1); code=$?
    [ $code -eq 124 ] || break
    echo "$dll: the runner hung; running it again"
  done
  echo "$out"
  line=$(echo "$out" | grep -E 'Total: [0-9]+' | tail -1)
  if [ -z "$line" ]; then failed=$((failed + 1)); rc=1; continue; fi
  num() { echo "$line" | grep -oE "$1: [0-9]+" | grep -oE '[0-9]+' || echo 0; }
  total=$(num Total); errors=$(num Errors); fails=$(num Failed); skipped=$(num Skipped)
  passed=$((passed + total - errors - fails - skipped)); failed=$((failed + errors + fails))
  [ $code -ne 0 ] && rc=1
done
echo "Tests: $passed passed, $failed failed"
exit $rc
