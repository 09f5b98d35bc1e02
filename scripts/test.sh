#!/usr/bin/env bash
# Builds every part in BelroLorSuite.sln, brings up the services the tests need
# (PostgreSQL with the SQL Server stand-in, the database, the local mail host)
# and runs each test project under Mono with xunit's console runner.
set -u
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
dotnet build BelroLorSuite.sln -nologo -v q -clp:ErrorsOnly || exit 1
for s in db-up db-create mail-up; do
  if [ -f "scripts/$s.sh" ]; then bash "scripts/$s.sh" || { echo "scripts/$s.sh failed"; exit 1; }; fi
done
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
passed=0; failed=0; skipped=0; rc=0
for dll in $(ls tests/*/bin/Debug/*.Tests.dll 2>/dev/null); do
  # a test project that hangs fails after 15 minutes instead of holding up the run
  out=$(timeout -s KILL 900 mono "$runner" "$dll" -noshadow -parallel none 2>&1) || rc=1
  echo "$out"
  line=$(echo "$out" | grep -E 'Total: [0-9]+' | tail -1)
  t=$(echo "$line" | sed -E 's/.*Total: ([0-9]+).*/\1/')
  e=$(echo "$line" | sed -E 's/.*Errors: ([0-9]+).*/\1/')
  f=$(echo "$line" | sed -E 's/.*Failed: ([0-9]+).*/\1/')
  k=$(echo "$line" | sed -E 's/.*Skipped: ([0-9]+).*/\1/')
  if [ -z "$line" ]; then rc=1; failed=$((failed + 1)); continue; fi
  passed=$((passed + t - f - e - k)); failed=$((failed + f + e)); skipped=$((skipped + k))
done
echo "$passed passed, $failed failed, $skipped skipped"
[ "$failed" -eq 0 ] && exit $rc || exit 1
