#!/bin/bash
# Builds the solution and runs every test project under Mono, one project at a time.
set -e
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build BackEnd.slnx -v q -nologo
scripts/db.sh
status=0
for proj in tests/*/*.csproj tests/*/*.vbproj; do
  [ -f "$proj" ] || continue
  dotnet test "$proj" --no-build -nologo || status=1
done
exit $status
