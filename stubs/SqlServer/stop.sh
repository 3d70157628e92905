#!/bin/bash
# Stops the SQL Server stand-in (TDS server and its private PostgreSQL cluster) that start.sh started.
set -uo pipefail
PGBIN="${JK_PGBIN:-/usr/lib/postgresql/15/bin}"
PGDATA_DIR="${JK_PGDATA:-/tmp/jkxml2opt-pg}"
STATE="${JK_SQLSTATE:-/tmp/jkxml2opt-sql}"
as_owner() { if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi; }

if [ -f "$STATE/sqlserver.pid" ]; then
    pid=$(cat "$STATE/sqlserver.pid")
    if kill -0 "$pid" 2>/dev/null; then
        kill "$pid"
        for _ in $(seq 1 50); do kill -0 "$pid" 2>/dev/null || break; sleep 0.1; done
    fi
    rm -f "$STATE/sqlserver.pid"
fi
if [ -f "$PGDATA_DIR/PG_VERSION" ]; then
    as_owner "$PGBIN/pg_ctl" -D "$PGDATA_DIR" -m fast -w stop >/dev/null 2>&1 || true
fi
