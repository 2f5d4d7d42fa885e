#!/usr/bin/env bash
# Starts the site on a fresh App_Data/app.db (src/schema.sql and tests/seed.sql), runs the tests
# against it over HTTP, and ends the server it started.
set -e
cd "$(dirname "$0")"
export PORT=${PORT:-8080}
rm -f App_Data/app.db
SEED=tests/seed.sql bash start.sh & server=$!
trap 'kill $server; wait $server || true' EXIT
until curl -so /dev/null "http://127.0.0.1:$PORT/src/ErrorForm.aspx"; do kill -0 $server; sleep 2; done
SITE_URL=http://127.0.0.1:$PORT dotnet test tests
