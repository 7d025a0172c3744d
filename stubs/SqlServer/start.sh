#!/bin/bash
# Stand-in: starts PostgreSQL and the TDS replacement of SQL Server for this project's tests and tries (idempotent).
# PostgreSQL: own cluster in /var/tmp/korekty-pg, 127.0.0.1:${KOREKTY_PGPORT:-54320}, OS user postgres; login sa, database gt_firma.
# Replacement: 127.0.0.1:${SQLSTUB_PORT:-1433}, log /var/tmp/korekty-sqlstub.log, pid /var/tmp/korekty-sqlstub.pid.
set -e
source "$(dirname "${BASH_SOURCE[0]}")/newdb.sh"
export KOREKTY_PGPORT="$PGPORT_KOREKTY"
STUBPORT="${SQLSTUB_PORT:-1433}"
STUBLOG=/var/tmp/korekty-sqlstub.log
STUBPID=/var/tmp/korekty-sqlstub.pid

if ! "$PGBIN/pg_isready" -q -h 127.0.0.1 -p "$PGPORT_KOREKTY"; then
    if [ ! -f "$PGDANE/PG_VERSION" ]; then
        mkdir -p "$PGDANE"
        chown postgres:postgres "$PGDANE"
        jako_postgres "$PGBIN/initdb" -D "$PGDANE" -U postgres -E UTF8 --locale=C.UTF-8 \
            --auth-local=peer --auth-host=scram-sha-256 >/dev/null
    fi
    jako_postgres "$PGBIN/pg_ctl" -D "$PGDANE" -l "$PGDANE/postgresql.log" -w -t 60 \
        -o "-c listen_addresses=127.0.0.1 -p $PGPORT_KOREKTY -c unix_socket_directories=$PGDANE" start >/dev/null
fi
for i in $(seq 60); do "$PGBIN/pg_isready" -q -h 127.0.0.1 -p "$PGPORT_KOREKTY" && break; sleep 1; done

psql_pg -d postgres <<'SQL'
DO $$ BEGIN
  IF NOT EXISTS (SELECT 1 FROM pg_roles WHERE rolname = 'sa') THEN
    CREATE ROLE sa LOGIN CREATEDB PASSWORD 'Sa_12345';
  END IF;
END $$;
SQL
if [ -z "$(psql_pg -d postgres -tAc "SELECT 1 FROM pg_database WHERE datname = 'gt_firma'")" ]; then
    nowa_baza gt_firma
fi

# The TDS replacement
port_otwarty() { (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null; }
if ! port_otwarty "$STUBPORT"; then
    DLL="$KATALOG/bin/Release/net10.0/SqlServerStub.dll"
    if [ ! -f "$DLL" ] || [ -n "$(find "$KATALOG" -path "$KATALOG/bin" -prune -o -path "$KATALOG/obj" -prune -o \
            \( -name '*.cs' -o -name '*.csproj' \) -newer "$DLL" -print)" ]; then
        wynik="$(dotnet build "$KATALOG/SqlServerStub.csproj" -c Release -v q -nologo 2>&1)" || { echo "$wynik" >&2; exit 1; }
    fi
    nohup dotnet "$DLL" --port "$STUBPORT" </dev/null >>"$STUBLOG" 2>&1 &
    echo $! >"$STUBPID"
    for i in $(seq 60); do
        port_otwarty "$STUBPORT" && break
        kill -0 "$(cat "$STUBPID")" 2>/dev/null || { echo "Zamiennik SQL Server nie wystartował, zobacz $STUBLOG" >&2; exit 1; }
        sleep 0.5
    done
    port_otwarty "$STUBPORT" || { echo "Zamiennik SQL Server nie słucha na porcie $STUBPORT" >&2; exit 1; }
fi
echo "PostgreSQL 127.0.0.1:$PGPORT_KOREKTY, zamiennik SQL Server 127.0.0.1:$STUBPORT"
