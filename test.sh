#!/usr/bin/env bash
# Builds, starts the service with its stand-ins on a fresh database, runs the tests against it and stops them.
run=$(mktemp -d)
source "$(dirname "$0")/serve.sh"
build || exit 1
trap 'stop_all; rm -rf "$run"' EXIT
start_all || exit 1
SERVICE_RUN_DIR=$run dotnet test "$root/tests/WebService1.Tests/WebService1.Tests.vbproj" -nologo | tee "$run/test.log"
status=${PIPESTATUS[0]}
sed -n 's/.*Failed: *\([0-9]*\), Passed: *\([0-9]*\), Skipped: *\([0-9]*\).*/tests: \2 passed, \1 failed, \3 skipped/p' "$run/test.log"
exit "$status"
