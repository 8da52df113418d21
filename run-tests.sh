#!/usr/bin/env bash
# Builds every project in the solution, then runs every test assembly (projects named *.Tests,
# under a folder named tests) with the xunit console runner under Mono. Exits non-zero when a
# build or a test fails.
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build PosLink.slnx -nologo -v q
runner="$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
status=0
found=0
for dll in $(find . -path '*/tests/*/bin/Debug/*.Tests.dll' -not -path '*/obj/*' | sort); do
  found=1
  echo "== $dll"
  mono "$runner" "$dll" -noshadow || status=1
done
[ "$found" = 1 ] || { echo "no test assembly found"; exit 1; }
exit $status
