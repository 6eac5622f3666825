#!/usr/bin/env bash
# Stand-in for the IBM i's database (DB2 for i) on the local PostgreSQL: creates the sign-on user's
# role and the database, then loads this folder's *.sql files in name order as that role.
# Settings: IBMI_DATABASE (default ibmi). The seed's user is LORDEVAN, password lordevan1.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
db=${IBMI_DATABASE:-ibmi}
as_postgres() { if [ "$(id -un)" = postgres ]; then "$@"; else su postgres -c "$(printf '%q ' "$@")"; fi; }
as_postgres psql -q -v ON_ERROR_STOP=1 -d postgres <<SQL
select 'create role lordevan login createrole' where not exists (select from pg_roles where rolname = 'lordevan') \gexec
alter role lordevan password 'lordevan1';
drop database if exists "$db" with (force);
create database "$db" owner lordevan;
SQL
files=()
for f in "$here"/*.sql; do files+=(-f "$f"); done
as_postgres psql -q -v ON_ERROR_STOP=1 -d "$db" -c 'set role lordevan' "${files[@]}"
