#!/usr/bin/env bash
# Builds both programs with their test projects, then runs every test under Mono in Xvfb, the
# way shared/NOTES.md runs the programs. Ends with the line "N passed, N failed".
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all LANG=fi_FI.UTF-8 PATH="$PWD/stubs:$PATH"
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
passed=0; failed=0; status=0
for project in tests/*/*.Tests.vbproj; do
  dotnet build "$project" -nologo -v q
  name=$(basename "$project" .vbproj)
  out="$(dirname "$project")/bin/Debug/net48"
  xvfb-run -a mono "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
    "$out/$name.dll" -parallel none -noshadow -xml "$out/results.xml" || status=1
  passed=$((passed + $(grep -o 'passed="[0-9]*"' "$out/results.xml" | head -1 | tr -dc 0-9)))
  failed=$((failed + $(grep -o 'failed="[0-9]*"' "$out/results.xml" | head -1 | tr -dc 0-9)))
done
echo "$passed passed, $failed failed"
exit $status
