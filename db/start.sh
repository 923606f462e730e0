#!/usr/bin/env bash
# Starts a throwaway local PostgreSQL cluster on localhost:55432 (database mate, user mate)
# and loads db/schema.sql into it. Run as root; the cluster runs as the postgres user.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
bin=$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -1)
data=${PGDATA_DIR:-/tmp/csvtransfer-pg}
if [ -f "$data/postmaster.pid" ]; then runuser -u postgres -- "$bin/pg_ctl" -D "$data" -m fast stop || true; fi
rm -rf "$data"; mkdir -p "$data"; chown postgres "$data"
runuser -u postgres -- "$bin/initdb" -D "$data" -U postgres -E UTF8 --locale=C.UTF-8 >/dev/null
runuser -u postgres -- "$bin/pg_ctl" -D "$data" -o "-p 55432 -k /tmp -c listen_addresses=localhost" -l "$data/log" -w start >/dev/null
psql -h localhost -p 55432 -U postgres -q -c "CREATE USER mate PASSWORD 'mate'" -c "CREATE DATABASE mate OWNER mate"
PGPASSWORD=mate psql -h localhost -p 55432 -U mate -d mate -q -v ON_ERROR_STOP=1 -f "$here/schema.sql"
echo "database ready on localhost:55432"
