#!/usr/bin/env bash
# Builds the whole suite (FlexReport.slnx) and runs every test project's assembly (*.Tests.csproj/.vbproj)
# under Mono, inside Xvfb, with MONO_IOMAP=all so that the code's backslash paths stand, and with a fresh, empty
# HOME, so that no state an earlier run left there (Mono's mwf_config, its HKCU registry) carries over.
# Closes with one line: "tests: N passed, N failed".
set -uo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build FlexReport.slnx -c Release -nologo -v q -clp:ErrorsOnly || exit 1
runner="$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
results="$(mktemp -d)"
mkdir "$results/home"
passed=0; failed=0; status=0
for proj in $(git ls-files '*.Tests.csproj' '*.Tests.vbproj' | sort); do
  name=$(basename "${proj%.*}")
  dll="$(dirname "$proj")/bin/Release/$name.dll"
  echo "== $name"
  HOME="$results/home" xvfb-run -a -s "-screen 0 1280x1024x24 -noreset" mono "$runner" "$dll" -noshadow -xml "$results/$name.xml" || status=1
  if [ -f "$results/$name.xml" ]; then
    p=$(grep -o 'passed="[0-9]*"' "$results/$name.xml" | head -1 | tr -dc 0-9)
    f=$(grep -o 'failed="[0-9]*"' "$results/$name.xml" | head -1 | tr -dc 0-9)
    passed=$((passed + ${p:-0})); failed=$((failed + ${f:-0}))
  else
    status=1
  fi
done
echo "tests: $passed passed, $failed failed"
[ "$failed" -eq 0 ] && [ "$passed" -gt 0 ] || status=1
exit $status
