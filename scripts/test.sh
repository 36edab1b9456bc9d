#!/usr/bin/env bash
# Builds everything, starts PostgreSQL and the SQL Server stand-in, creates the schema, and runs every
# test project under Mono with xunit's console runner. Last line: "Tests: N passed, N failed".
set -uo pipefail
cd "$(dirname "$0")/.."
bash scripts/setup.sh || exit 1
runner="$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
passed=0; failed=0; rc=0
for dll in tests/*/bin/Debug/*Tests.dll; do
  out=$(mono "$runner" "$dll" -noshadow 2>&1); code=$?
  echo "$out"
  line=$(echo "$out" | grep -E 'Total: [0-9]+' | tail -1)
  if [ -z "$line" ]; then failed=$((failed + 1)); rc=1; continue; fi
  read -r total errors fails skipped <<<"$(echo "$line" | sed -E 's/.*Total: ([0-9]+), Errors: ([0-9]+), Failed: ([0-9]+), Skipped: ([0-9]+).*/\1 \2 \3 \4/')"
  passed=$((passed + total - errors - fails - skipped)); failed=$((failed + errors + fails))
  [ $code -ne 0 ] && rc=1
done
echo "Tests: $passed passed, $failed failed"
exit $rc
