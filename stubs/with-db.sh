#!/usr/bin/env bash
# Stand-in for the Oracle server: installs PostgreSQL 15 when it is missing, starts a private
# server on a Unix socket, creates a fresh database with the stand-in's Oracle functions and the
# schema, then runs the given command with the connection string in ORACLE_STANDIN_CONNECTION;
# the server is stopped and removed when the command ends.
# Usage: stubs/with-db.sh COMMAND [ARGS...]
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
top=$(cd "$here/.." && pwd)
bin=/usr/lib/postgresql/15/bin

if [ ! -x "$bin/postgres" ]; then
  apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq postgresql >/dev/null
fi
as_pg() { if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi; }

# Each run has a server of its own, in a new folder that also holds its socket, so a server that
# an earlier run left behind, stopped, frozen or holding a port, is never taken for this one.
data=$(mktemp -d "${TMPDIR:-/tmp}/clssitz-pg.XXXXXX")
stop_server() {
  as_pg "$bin/pg_ctl" -D "$data" -m immediate stop >/dev/null 2>&1 || true
  rm -rf "$data"
}
trap stop_server EXIT
[ "$(id -u)" = 0 ] && chown postgres "$data"
as_pg "$bin/initdb" -D "$data" -U postgres --auth=trust -E UTF8 --locale=C.UTF-8 >/dev/null
as_pg "$bin/pg_ctl" -D "$data" -l "$data/server.log" -w \
  -o "-k $data -c listen_addresses=''" start >/dev/null || { cat "$data/server.log" >&2; exit 1; }

psql_run() { "$bin/psql" -X -q -v ON_ERROR_STOP=1 -h "$data" -U postgres "$@"; }
psql_run -d postgres -c "CREATE DATABASE clssitz"
psql_run -d clssitz -f "$here/OracleClient/oracle_compat.sql" -f "$top/src/schema.sql" >/dev/null

export ORACLE_STANDIN_CONNECTION="Host=$data;Username=postgres;Database=clssitz"
echo "ORACLE_STANDIN_CONNECTION=$ORACLE_STANDIN_CONNECTION" >&2
"$@"
