#!/usr/bin/env bash
# Installs what is missing, starts PostgreSQL, prepares the database, builds and serves
# the site at http://127.0.0.1:8080/ until stopped.
set -e
cd "$(dirname "$0")"
if ! command -v fastcgi-mono-server4 >/dev/null || ! command -v nginx >/dev/null || ! command -v pg_ctlcluster >/dev/null; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y mono-fastcgi-server4 nginx-light postgresql
fi
service postgresql start
until su postgres -c "pg_isready -q"; do sleep 1; done
su postgres -c "psql -tAc \"SELECT 1 FROM pg_roles WHERE rolname = 'postgresql'\"" | grep -q 1 ||
    su postgres -c "psql -c \"CREATE ROLE postgresql LOGIN PASSWORD 'postgresql'\""
su postgres -c "psql -tAc \"SELECT 1 FROM pg_database WHERE datname = 'postgresql'\"" | grep -q 1 ||
    su postgres -c "createdb -O postgresql postgresql"
PGPASSWORD=postgresql psql -q -h 127.0.0.1 -U postgresql -d postgresql -v ON_ERROR_STOP=1 -f db/schema.sql
dotnet build src
fastcgi-mono-server4 /applications=/:"$PWD/src" /socket=tcp:127.0.0.1:9000 &
fastcgi=$!
nginx -p "$PWD" -c nginx.conf &
web=$!
trap 'kill $fastcgi $web 2>/dev/null' EXIT
trap 'exit 143' INT TERM
wait
