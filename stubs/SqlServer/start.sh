#!/bin/bash
# Starts the SQL Server stand-in (stands in for Microsoft SQL Server with Comarch Optima's
# databases): a private PostgreSQL cluster with the databases of db/*.sql, and the TDS server
# (SqlServer.vbproj) in front of it on 127.0.0.1. Idempotent: what already runs is left alone.
#   start.sh [--reset]      --reset drops and reloads the databases (as reset-db.sh does)
# Environment: JK_PGDATA (cluster dir, default /tmp/jkxml2opt-pg), JK_PGPORT (55432),
#   JK_SQLPORT (14330), JK_SQLSTATE (log and pid dir, default /tmp/jkxml2opt-sql),
#   JK_SQLLOG=1 logs every statement and its PostgreSQL text.
set -euo pipefail
HERE="$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)"
PGBIN="${JK_PGBIN:-/usr/lib/postgresql/15/bin}"
PGDATA_DIR="${JK_PGDATA:-/tmp/jkxml2opt-pg}"
PGPORT="${JK_PGPORT:-55432}"
SQLPORT="${JK_SQLPORT:-14330}"
STATE="${JK_SQLSTATE:-/tmp/jkxml2opt-sql}"
RESET=0
[ "${1:-}" = "--reset" ] && RESET=1
export DOTNET_NOLOGO=1 DOTNET_CLI_TELEMETRY_OPTOUT=1

# PostgreSQL refuses to run as root: the cluster belongs to the postgres user then.
as_owner() { if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi; }
listening() { (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null; }
PSQL=(env PGOPTIONS=--client-min-messages=warning psql -X -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -p "$PGPORT" -U postgres)

mkdir -p "$STATE"
if [ ! -f "$PGDATA_DIR/PG_VERSION" ]; then
    mkdir -p "$PGDATA_DIR"
    [ "$(id -u)" = 0 ] && chown postgres: "$PGDATA_DIR"
    chmod 700 "$PGDATA_DIR"
    echo "initdb $PGDATA_DIR"
    # ICU with Polish rules: case-insensitive citext comparisons and Polish sort order
    as_owner "$PGBIN/initdb" -D "$PGDATA_DIR" -A trust -U postgres -E UTF8 --locale=C.UTF-8 \
        --locale-provider=icu --icu-locale=pl-PL >"$STATE/initdb.log" 2>&1 \
    || as_owner "$PGBIN/initdb" -D "$PGDATA_DIR" -A trust -U postgres -E UTF8 --locale=C.UTF-8 >"$STATE/initdb.log" 2>&1
fi
if ! as_owner "$PGBIN/pg_ctl" -D "$PGDATA_DIR" status >/dev/null 2>&1; then
    echo "starting PostgreSQL on 127.0.0.1:$PGPORT"
    as_owner "$PGBIN/pg_ctl" -D "$PGDATA_DIR" -l "$PGDATA_DIR/postgresql.log" -w -t 60 \
        -o "-p $PGPORT -c listen_addresses=127.0.0.1 -k $PGDATA_DIR" start >/dev/null
fi
have=$("${PSQL[@]}" -d postgres -tAc "SELECT count(*) FROM pg_database WHERE datname IN ('cdn_demo','cdn_demo2','cdn_knf_konfiguracja')")
if [ "$RESET" = 1 ] || [ "$have" != 3 ]; then
    echo "loading databases from $HERE/db"
    for f in "$HERE"/db/*.sql; do
        "${PSQL[@]}" -d postgres -f "$f" >/dev/null
    done
fi

if listening "$SQLPORT"; then
    exit 0
fi
echo "building the SQL Server stand-in"
dotnet build "$HERE/SqlServer.vbproj" -c Release -nologo -v q >"$STATE/build.log" 2>&1 \
    || { cat "$STATE/build.log"; exit 1; }
LOGARG=()
[ "${JK_SQLLOG:-0}" = 1 ] && LOGARG=(--log)
nohup dotnet "$HERE/bin/Release/net10.0/SqlServer.dll" --port "$SQLPORT" --pg-host 127.0.0.1 --pg-port "$PGPORT" \
    --db-dir "$HERE/db" "${LOGARG[@]}" >"$STATE/sqlserver.log" 2>&1 </dev/null &
echo $! >"$STATE/sqlserver.pid"
for _ in $(seq 1 100); do
    if listening "$SQLPORT"; then
        echo "SQL Server stand-in on 127.0.0.1,$SQLPORT (log $STATE/sqlserver.log)"
        exit 0
    fi
    kill -0 "$(cat "$STATE/sqlserver.pid")" 2>/dev/null || break
    sleep 0.3
done
echo "the SQL Server stand-in did not start:" >&2
cat "$STATE/sqlserver.log" >&2
exit 1
