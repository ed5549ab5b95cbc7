#!/usr/bin/env bash
# Stand-in for SQL Server: PostgreSQL on 127.0.0.1, reached through ODBC (driver "PostgreSQL Unicode"),
# with the two T-SQL pieces that the given SQL uses (isnull(x,y) and + on strings) made as PostgreSQL
# objects. Installs what is missing, starts the server, makes the role drarelio (password drarelio) and
# the database $1 (default drarelio) with src/schema.sql when it is new, then loads each further file.
# Running it again does no harm.
set -eu
here=$(cd "$(dirname "$0")" && pwd)
db=${1:-drarelio}
shift || true
if ! command -v pg_lsclusters >/dev/null || ! odbcinst -q -d 2>/dev/null | grep -q "PostgreSQL Unicode"; then
  apt-get install -y -q postgresql unixodbc odbc-postgresql >/dev/null
fi
read -r ver name _ < <(pg_lsclusters -h | head -n 1)
pg_ctlcluster "$ver" "$name" start >/dev/null 2>&1 || true
until pg_isready -q -h 127.0.0.1; do sleep 1; done
su_sql() { su postgres -c "psql -q -v ON_ERROR_STOP=1 $*"; }
if [ -z "$(su_sql "-tAc \"select 1 from pg_roles where rolname='drarelio'\"")" ]; then
  su_sql "-c \"create role drarelio login password 'drarelio'\""
fi
export PGPASSWORD=drarelio
if [ -z "$(su_sql "-tAc \"select 1 from pg_database where datname='$db'\"")" ]; then
  su_sql "-c \"create database $db owner drarelio\""
  psql -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -U drarelio "$db" -f "$here/tsql.sql" -f "$here/../../src/schema.sql"
fi
for f in "$@"; do
  psql -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -U drarelio "$db" -f "$f"
done
