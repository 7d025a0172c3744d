#!/bin/bash
# Stand-in: stops the TDS replacement of SQL Server and this project's PostgreSQL (see start.sh).
source "$(dirname "${BASH_SOURCE[0]}")/newdb.sh"
STUBPID=/var/tmp/korekty-sqlstub.pid
if [ -f "$STUBPID" ]; then
    pid="$(cat "$STUBPID")"
    kill "$pid" 2>/dev/null && for i in $(seq 20); do kill -0 "$pid" 2>/dev/null || break; sleep 0.25; done
    rm -f "$STUBPID"
fi
if [ -f "$PGDANE/postmaster.pid" ]; then
    jako_postgres "$PGBIN/pg_ctl" -D "$PGDANE" -m fast -w stop >/dev/null
fi
echo "Zatrzymano"
