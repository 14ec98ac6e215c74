#!/usr/bin/env bash
# Builds, starts the service with its stand-ins on a fresh database, runs the tests against it and stops them.
run=$(mktemp -d)
source "$(dirname "$0")/serve.sh"
build || exit 1
trap 'stop_all; rm -rf "$run"' EXIT
start_all || exit 1
SERVICE_RUN_DIR=$run dotnet test "$root/tests/WebService1.Tests/WebService1.Tests.vbproj" -nologo
