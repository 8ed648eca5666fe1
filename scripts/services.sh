#!/usr/bin/env bash
# Runs the service stand-in (stubs/Services) on http://127.0.0.1:8081/ in the foreground, building it first when
# its build is missing or older than its sources. scripts/start.sh runs this in the background (pid in
# run/services.pid, log in run/services.log); scripts/stop.sh ends it.
set -euo pipefail
cd "$(dirname "$0")/../stubs/Services"
DLL=bin/Release/net10.0/Services.dll
if [ ! -f "$DLL" ] || [ -n "$(find . -maxdepth 1 -name '*.vb*' -newer "$DLL")" ]; then
  dotnet build -nologo -v q -c Release
fi
exec dotnet "$DLL"
