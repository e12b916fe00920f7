#!/usr/bin/env bash
# Builds the host stand-in and the plug-in, then starts the host with the plug-in in the current
# folder; it reads one command a line from standard input.
set -euo pipefail
root="$(cd "$(dirname "$0")" && pwd)"
if ! command -v mono >/dev/null; then
  apt-get update
  DEBIAN_FRONTEND=noninteractive apt-get install -y mono-complete libgdiplus
fi
plugin=002_GARRIMEXGamePluginsDirtShowdownS/src
dotnet build "$root/stubs/Commander3/Commander3.csproj" -nologo -v q >&2
dotnet build "$root/$plugin/GARRIMEXGamePluginsDirtShowdownS.vbproj" -nologo -v q >&2
exec mono "$root/stubs/Commander3/bin/Debug/net48/Commander3.exe" \
  "$root/$plugin/bin/Debug/net48/GARRIMEXGamePluginsDirtShowdownS.dll"
