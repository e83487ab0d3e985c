#!/usr/bin/env bash
# Starts PostgreSQL on 127.0.0.1 and creates the program's databases, loading every SQL file
# of db/<name>/ in name order into the database <name>. A database that exists is kept,
# unless --fresh is given, which drops and reloads it (all, or the databases named after it).
# Used by the start commands, the test command and .ci/run alike.
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
fresh=0; [ "${1:-}" = "--fresh" ] && { fresh=1; shift; }
only=" $* "
if ! pg_lsclusters -h 2>/dev/null | grep -q online; then
  service postgresql start >/dev/null
fi
for i in $(seq 1 30); do su postgres -c "psql -qtAc 'select 1'" >/dev/null 2>&1 && break; sleep 1; done
psql_pg() { su postgres -c "psql -v ON_ERROR_STOP=1 -qtA $*"; }
psql_pg "-c \"DO \\\$\\\$BEGIN IF NOT EXISTS (SELECT 1 FROM pg_roles WHERE rolname='app') THEN CREATE ROLE app LOGIN PASSWORD 'app'; END IF; END\\\$\\\$\"" >/dev/null
for dir in "$here"/*/; do
  name=$(basename "$dir")
  ls "$dir"*.sql >/dev/null 2>&1 || continue
  exists=$(psql_pg "-l" | cut -d'|' -f1 | grep -Fx "$name" || true)
  if [ "$fresh" = 1 ] && [ -n "$exists" ] && { [ "$only" = "  " ] || [[ "$only" == *" $name "* ]]; }; then
    psql_pg "-c 'DROP DATABASE $name WITH (FORCE)'" >/dev/null; exists=""
  fi
  [ -n "$exists" ] && continue
  psql_pg "-c 'CREATE DATABASE $name OWNER app'" >/dev/null
  for f in "$dir"*.sql; do
    PGPASSWORD=app psql -h 127.0.0.1 -U app -d "$name" -v ON_ERROR_STOP=1 -q -f "$f" >/dev/null
  done
done
