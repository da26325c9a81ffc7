#!/bin/bash
# pg-setup.sh: installs (if missing), starts and prepares the local PostgreSQL server that stands in
# for Oracle (see stubs/OracleClient): role and database sk5022 (password sk5022), then a fresh
# public schema loaded from src/sql/schema.sql when it is missing. Run as root; safe to run again.
# Usage: bash stubs/pg-setup.sh [--reset] [extra.sql ...]   (--reset makes the schema anew; extra
# files are loaded after the schema, e.g. tests/data/sample.sql)
set -e
export PGOPTIONS="-c client_min_messages=warning"
DIR="$(cd "$(dirname "$0")" && pwd)"

if ! ls /usr/lib/postgresql/*/bin/postgres >/dev/null 2>&1; then
    if ! apt-cache show postgresql >/dev/null 2>&1; then
        apt-get update
    fi
    DEBIAN_FRONTEND=noninteractive apt-get install -y postgresql
fi

VER="$(ls /usr/lib/postgresql | sort -V | tail -1)"
if ! pg_lsclusters -h | grep -q "^$VER  *main "; then
    pg_createcluster "$VER" main
fi
if ! pg_lsclusters -h | grep -q "^$VER  *main .* online "; then
    pg_ctlcluster "$VER" main start
fi
for i in $(seq 30); do
    pg_isready -q -h localhost -p 5432 && break
    sleep 1
done

su postgres -c "psql -q -v ON_ERROR_STOP=1" <<'SQL'
SELECT 'CREATE ROLE sk5022 LOGIN PASSWORD ''sk5022'''
 WHERE NOT EXISTS (SELECT 1 FROM pg_roles WHERE rolname = 'sk5022') \gexec
SELECT 'CREATE DATABASE sk5022 OWNER sk5022 ENCODING ''UTF8'' TEMPLATE template0'
 WHERE NOT EXISTS (SELECT 1 FROM pg_database WHERE datname = 'sk5022') \gexec
SQL

export PGPASSWORD=sk5022 PGCLIENTENCODING=UTF8
PSQL="psql -q -v ON_ERROR_STOP=1 -h localhost -p 5432 -U sk5022 -d sk5022"
if [ "${1:-}" = "--reset" ] || [ -z "$($PSQL -tAc "SELECT to_regclass('msg')")" ]; then
    $PSQL -c "DROP SCHEMA IF EXISTS public CASCADE" -c "CREATE SCHEMA public"
    $PSQL -f "$DIR/../src/sql/schema.sql"
fi
[ "${1:-}" = "--reset" ] && shift
for f in "$@"; do
    $PSQL -f "$f"
done
echo "pg-setup: database sk5022 ready"
