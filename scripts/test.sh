#!/usr/bin/env bash
# Build-and-test: builds, starts the store, runs the tests over HTTP, stops what it started.
set -uo pipefail
cd "$(dirname "$0")/.."
bash scripts/start.sh || { bash scripts/stop.sh; exit 1; }
(cd tests && dotnet test -nologo)
status=$?
bash scripts/stop.sh
exit $status
