#!/usr/bin/env bash
# Builds both parts, the stubs and the tests, then runs every test assembly under Mono.
set -euo pipefail
cd "$(dirname "$0")"
if ! command -v mono >/dev/null; then
  apt-get update
  DEBIAN_FRONTEND=noninteractive apt-get install -y mono-complete libgdiplus
fi
tests=(001_SXState/tests/SXState.Tests.csproj
  002_GARRIMEXGamePluginsDirtShowdownS/tests/GARRIMEXGamePluginsDirtShowdownS.Tests.vbproj)
for project in "${tests[@]}"; do dotnet build "$project" -nologo -v q; done
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
log=$(mktemp)
status=0
for project in "${tests[@]}"; do
  name=$(basename "${project%.*}")
  mono "$packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe" \
    "$(dirname "$project")/bin/Debug/net48/$name.dll" | tee -a "$log" || status=1
done
grep -o 'Total: [0-9]*, Errors: [0-9]*, Failed: [0-9]*' "$log" |
  awk -F'[:,] *' '{ t += $2; f += $4 + $6 } END { print t - f " passed, " f " failed" }'
exit $status
