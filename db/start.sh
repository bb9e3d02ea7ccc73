#!/usr/bin/env bash
# Starts a throw-away PostgreSQL cluster on 127.0.0.1:5433 with db/schema.sql loaded into the
# database cas; "db/start.sh stop" stops it and removes it.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
data=/tmp/cas-pgdata
runuser -u postgres -- pg_ctl -D "$data" -m fast stop >/dev/null 2>&1 || true
rm -rf "$data"
[ "${1:-}" = stop ] && exit 0
mkdir -p "$data" && chown postgres "$data"
runuser -u postgres -- initdb -D "$data" -A trust -U postgres >/dev/null
runuser -u postgres -- pg_ctl -D "$data" -l "$data/server.log" -w -o "-p 5433 -k /tmp -c listen_addresses=127.0.0.1" start >/dev/null
psql -h 127.0.0.1 -p 5433 -U postgres -q -c 'CREATE DATABASE cas'
psql -h 127.0.0.1 -p 5433 -U postgres -d cas -q -v ON_ERROR_STOP=1 -f "$here/schema.sql"
echo "PostgreSQL on 127.0.0.1:5433, database cas"
