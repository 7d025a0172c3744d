#!/bin/bash
# Stand-in: makes a GT database on this project's PostgreSQL (replacing SQL Server) for tests and tries.
# Usage: newdb.sh NAME - drops the database NAME (with force) and makes it anew from sql/compat.sql and sql/gt_schema.sql.
# start.sh sources this file for the settings and the function nowa_baza.

KATALOG="$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)"
PGPORT_KOREKTY="${KOREKTY_PGPORT:-54320}"
PGDANE=/var/tmp/korekty-pg
PGBIN="/usr/lib/postgresql/$(ls /usr/lib/postgresql | sort -n | tail -1)/bin"

# Runs a command as the OS user postgres (directly when already that user).
jako_postgres() {
    if [ "$(id -u)" = 0 ]; then (cd / && runuser -u postgres -- "$@"); else "$@"; fi
}

# psql as superuser postgres through the socket in the data directory; stdin is the SQL.
psql_pg() {
    PGOPTIONS="-c client_min_messages=warning" jako_postgres "$PGBIN/psql" -X -q -v ON_ERROR_STOP=1 -h "$PGDANE" -p "$PGPORT_KOREKTY" -U postgres "$@"
}

nowa_baza() {
    local baza="$1"
    [ -n "$baza" ] || { echo "Podaj nazwę bazy" >&2; return 1; }
    psql_pg -d postgres <<SQL || return 1
DROP DATABASE IF EXISTS "$baza" WITH (FORCE);
CREATE DATABASE "$baza" OWNER sa;
ALTER DATABASE "$baza" SET search_path = dbo, public;
SQL
    if ! { { [ ! -f "$KATALOG/sql/compat.sql" ] || psql_pg -d "$baza" < "$KATALOG/sql/compat.sql"; } &&
           psql_pg -d "$baza" <<'SQL' &&
CREATE SCHEMA IF NOT EXISTS dbo AUTHORIZATION sa;
ALTER SCHEMA dbo OWNER TO sa;
DO $$ DECLARE s text; BEGIN
  FOR s IN SELECT nspname FROM pg_namespace WHERE nspname NOT LIKE 'pg\_%' AND nspname <> 'information_schema' LOOP
    EXECUTE format('GRANT USAGE ON SCHEMA %I TO sa', s);
    EXECUTE format('GRANT SELECT ON ALL TABLES IN SCHEMA %I TO sa', s);
  END LOOP;
END $$;
SQL
           { echo "SET ROLE sa;"; cat "$KATALOG/sql/gt_schema.sql"; } | psql_pg -d "$baza"; }; then
        psql_pg -d postgres -c "DROP DATABASE IF EXISTS \"$baza\" WITH (FORCE)"
        echo "Nie udało się utworzyć bazy $baza" >&2
        return 1
    fi
    echo "Baza $baza gotowa"
}

if [ "${BASH_SOURCE[0]}" = "$0" ]; then
    set -e
    "$PGBIN/pg_isready" -q -h 127.0.0.1 -p "$PGPORT_KOREKTY" || { echo "PostgreSQL nie działa: uruchom start.sh" >&2; exit 1; }
    nowa_baza "$1"
fi
