#!/usr/bin/env bash
# Builds the site (src/bin/GarbeTor.dll with stubs/), one build at a time.
set -euo pipefail
cd "$(dirname "$0")/.."
exec flock /tmp/garbetor-build.lock dotnet build src/GarbeTor.vbproj -nologo -v q -clp:ErrorsOnly "$@"
