#!/usr/bin/env bash
# Starts the site as start.sh does, loads the tests' rows, runs the tests, and stops what it started.
set -e
cd "$(dirname "$0")"
postgres_was_running=false
pg_isready -q -h 127.0.0.1 2>/dev/null && postgres_was_running=true
./start.sh > /tmp/postgresql-site.log 2>&1 &
site=$!
stop() {
    kill $site 2>/dev/null || true
    wait $site 2>/dev/null || true
    if [ $postgres_was_running = false ] && [ -f /var/run/postgresql/15-main.pid ]; then
        kill $(head -n 1 /var/run/postgresql/15-main.pid)
    fi
}
trap stop EXIT
for try in $(seq 120); do
    curl -sf -o /dev/null http://127.0.0.1:8080/Default.aspx && break
    kill -0 $site 2>/dev/null && [ $try -lt 120 ] || { cat /tmp/postgresql-site.log; exit 1; }
    sleep 2
done
PGPASSWORD=postgresql psql -q -h 127.0.0.1 -U postgresql -d postgresql -v ON_ERROR_STOP=1 -f tests/data.sql
dotnet test tests
