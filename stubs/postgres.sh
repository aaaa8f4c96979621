#!/bin/bash
# The SQL Server stand-in's database server: the PostgreSQL 15 that SqlServerStandIn.vb hands the
# program's SQL on to. Creates, if missing, a cluster in $ALLERGYMASTER_PGDATA (default
# ~/.allergymaster-pg; as root, the server runs as user postgres and the default is that user's
# home), starts it on localhost port 5499 with trust authentication, and creates the database
# "allergy" (Greek ICU collation) from ../src/AllergyDB/schema.sql. Safe to run again.
#   postgres.sh         make sure it all exists and runs
#   postgres.sh reset   also drop the database and create it anew
#   postgres.sh stop    stop the server
set -e
BIN=/usr/lib/postgresql/15/bin
SCHEMA=$(cd "$(dirname "$0")/../src/AllergyDB" && pwd)/schema.sql
if [ "$(id -u)" = 0 ]; then home=~postgres; else home=$HOME; fi
DATA=${ALLERGYMASTER_PGDATA:-$home/.allergymaster-pg}
[ "$1" = stop ] || mkdir -p "$DATA"
DATA=$(cd "$DATA" && pwd)
cd /
as_pg() { if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi; }
sql() { "$BIN/psql" -h 127.0.0.1 -p 5499 -U postgres -X -q -v ON_ERROR_STOP=1 "$@"; }

if [ "$1" = stop ]; then as_pg "$BIN/pg_ctl" -D "$DATA" -m fast stop; exit; fi

if [ ! -s "$DATA/PG_VERSION" ]; then
    [ "$(id -u)" = 0 ] && chown postgres: "$DATA"
    as_pg "$BIN/initdb" -D "$DATA" -U postgres --auth=trust -E UTF8 --locale=C.UTF-8 >/dev/null
    printf "port = 5499\nlisten_addresses = 'localhost'\nunix_socket_directories = ''\n" >> "$DATA/postgresql.conf"
fi
as_pg "$BIN/pg_ctl" -D "$DATA" status >/dev/null ||
    as_pg "$BIN/pg_ctl" -D "$DATA" -l "$DATA/server.log" -w start >/dev/null

[ "$1" = reset ] && sql -d postgres -c "DROP DATABASE IF EXISTS allergy WITH (FORCE)"
if [ -z "$(sql -d postgres -Atc "SELECT 1 FROM pg_database WHERE datname = 'allergy'")" ]; then
    sql -d postgres -c "CREATE DATABASE allergy TEMPLATE template0 LOCALE_PROVIDER icu ICU_LOCALE 'el-GR' LOCALE 'C.UTF-8'" \
        -c "ALTER DATABASE allergy SET search_path = dbo, public"
    # What T-SQL has and PostgreSQL lacks: + joins strings, and bit columns compare with 1.
    sql -d allergy -1 -f - -f "$SCHEMA" <<'EOF'
CREATE OPERATOR public.+ (LEFTARG = text, RIGHTARG = text, FUNCTION = textcat);
CREATE FUNCTION public.bool_eq_int(boolean, int) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT $1::int = $2';
CREATE FUNCTION public.int_eq_bool(int, boolean) RETURNS boolean LANGUAGE sql IMMUTABLE AS 'SELECT $1 = $2::int';
CREATE OPERATOR public.= (LEFTARG = boolean, RIGHTARG = int, FUNCTION = public.bool_eq_int, COMMUTATOR = =);
CREATE OPERATOR public.= (LEFTARG = int, RIGHTARG = boolean, FUNCTION = public.int_eq_bool, COMMUTATOR = =);
EOF
fi
