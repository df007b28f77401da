#!/bin/bash
# Builds the solution and runs every test project under Mono, one project at a time.
set -e -o pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build BackEnd.slnx -v q -nologo
scripts/db.sh
status=0 passed=0 failed=0
log=$(mktemp)
for proj in tests/*/*.csproj tests/*/*.vbproj; do
  [ -f "$proj" ] || continue
  timeout 900 dotnet test "$proj" --no-build -nologo 2>&1 | tee "$log" || status=1
  p=$(sed -n 's/.*Passed: *\([0-9]*\),.*/\1/p' "$log" | tail -1); f=$(sed -n 's/.*Failed: *\([0-9]*\),.*/\1/p' "$log" | tail -1)
  [ -n "$p" ] || { status=1; f=$((${f:-0} + 1)); echo "no test result: $proj"; }
  passed=$((passed + ${p:-0})); failed=$((failed + ${f:-0}))
done
rm -f "$log"
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ] || status=1
exit $status
