#!/usr/bin/env bash
# Build-and-test: builds, starts the store, runs the tests over HTTP, stops what it started.
# The admin pages rewrite src/GarbeTor.config: the tests' changes are undone at the end.
set -uo pipefail
cd "$(dirname "$0")/.."
mkdir -p run && cp src/GarbeTor.config run/GarbeTor.config.before-tests
bash scripts/start.sh || { bash scripts/stop.sh; exit 1; }
(cd tests && dotnet test -nologo)
status=$?
bash scripts/stop.sh
cp run/GarbeTor.config.before-tests src/GarbeTor.config
exit $status
