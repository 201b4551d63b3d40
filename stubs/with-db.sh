#!/usr/bin/env bash
# Stand-in for the Oracle server: installs PostgreSQL 15 when it is missing, starts a private
# server on 127.0.0.1, creates a fresh database with the stand-in's Oracle functions and the
# schema, then runs the given command with the connection string in ORACLE_STANDIN_CONNECTION.
# Usage: stubs/with-db.sh COMMAND [ARGS...]
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
top=$(cd "$here/.." && pwd)
port=${ORACLE_STANDIN_PORT:-54329}
data=${ORACLE_STANDIN_DATA:-/tmp/clssitz-pgdata}
bin=/usr/lib/postgresql/15/bin

if [ ! -x "$bin/postgres" ]; then
  apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq postgresql >/dev/null
fi
as_pg() { if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi; }

if ! "$bin/pg_isready" -q -h 127.0.0.1 -p "$port"; then
  # A server whose machine stopped under it leaves its lock files behind; their pid may since be
  # another process's, which would pass for the server. Only a live postgres keeps its lock.
  for lock in "$data/postmaster.pid" "/tmp/.s.PGSQL.$port.lock"; do
    pid=$(head -n 1 "$lock" 2>/dev/null || true)
    if [ -n "$pid" ] && [ "$(cat "/proc/$pid/comm" 2>/dev/null)" != postgres ]; then rm -f "$lock"; fi
  done
  if [ ! -f "$data/PG_VERSION" ]; then
    mkdir -p "$data"
    [ "$(id -u)" = 0 ] && chown postgres "$data"
    as_pg "$bin/initdb" -D "$data" -U postgres --auth=trust -E UTF8 --locale=C.UTF-8 >/dev/null
  fi
  as_pg "$bin/pg_ctl" -D "$data" -l "$data/server.log" -w \
    -o "-p $port -k /tmp -c listen_addresses=127.0.0.1" start >/dev/null
fi

psql_run() { "$bin/psql" -X -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -p "$port" -U postgres "$@"; }
psql_run -d postgres -c "DROP DATABASE IF EXISTS clssitz" -c "CREATE DATABASE clssitz"
psql_run -d clssitz -f "$here/OracleClient/oracle_compat.sql" -f "$top/src/schema.sql" >/dev/null

export ORACLE_STANDIN_CONNECTION="Host=127.0.0.1;Port=$port;Username=postgres;Database=clssitz"
echo "ORACLE_STANDIN_CONNECTION=$ORACLE_STANDIN_CONNECTION" >&2
"$@"
