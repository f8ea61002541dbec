#!/usr/bin/env bash
# Starts the project's PostgreSQL server on 127.0.0.1 with a data folder of its own (outside git)
# and creates each database from its script: db/<name>.sql makes the database <name>.
# db/common.sql goes into template1 first, so that every database has it (the text + operator).
# Usage: db/up.sh [--fresh]   (--fresh drops and recreates the databases)
# PGPORT (default 5432) picks the port; db/odbc.ini names no port, so the programs follow PGPORT too.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
port=${PGPORT:-5432}
data=${GDB_DATA:-/tmp/gproject-pgdata-$port}
bin=$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -n 1)
as_pg() { if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi; }
if [ ! -s "$data/PG_VERSION" ]; then
  mkdir -p "$data"; [ "$(id -u)" = 0 ] && chown postgres: "$data"
  as_pg "$bin/initdb" -D "$data" -U postgres --auth=trust -E UTF8 --locale=C.UTF-8 >/dev/null
fi
if ! as_pg "$bin/pg_ctl" -D "$data" status >/dev/null 2>&1; then
  as_pg "$bin/pg_ctl" -D "$data" -l "$data/server.log" -w \
    -o "-c listen_addresses=127.0.0.1 -p $port -k /tmp" start >/dev/null
fi
psql=(psql -X -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -p "$port" -U postgres)
if [ -f "$here/common.sql" ]; then "${psql[@]}" -d template1 -f "$here/common.sql" >/dev/null; fi
for f in "$here"/*.sql; do
  name=$(basename "$f" .sql); [ "$name" = common ] && continue
  exists=$("${psql[@]}" -d postgres -tAc "SELECT 1 FROM pg_database WHERE datname='$name'")
  if [ -n "$exists" ] && [ "${1:-}" = --fresh ]; then "${psql[@]}" -d postgres -c "DROP DATABASE \"$name\" WITH (FORCE)"; exists=; fi
  if [ -z "$exists" ]; then
    "${psql[@]}" -d postgres -c "CREATE DATABASE \"$name\""
    "${psql[@]}" -d "$name" -f "$f" >/dev/null
  fi
done
echo "PostgreSQL up on 127.0.0.1:$port ($data)"
