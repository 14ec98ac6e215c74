#!/usr/bin/env bash
# Builds and serves the web service at http://127.0.0.1:8090/Service1.asmx until Ctrl-C.
run=${RUN_DIR:-$(cd "$(dirname "$0")" && pwd)/run}
source "$(dirname "$0")/serve.sh"
build || exit 1
trap 'stop_all; exit 0' INT TERM
start_all || { stop_all; exit 1; }
echo "Serving $url (databases and logs in $run); Ctrl-C stops it."
wait
