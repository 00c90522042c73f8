#!/usr/bin/env bash
# Starts the local PostgreSQL 15 cluster (installing it where it is missing) and loads the database
# 'welnono' (or $WELNONO_DB) anew from db/*.sql and the framework stand-ins' stubs/frw_schema.sql. Run as root.
set -euo pipefail
cd "$(dirname "$0")/.."
db=${WELNONO_DB:-welnono}
if ! command -v pg_ctlcluster >/dev/null || [ ! -d /etc/postgresql/15/main ]; then
  apt-get update && apt-get install -y postgresql
fi
pg_ctlcluster 15 main start 2>/dev/null || pg_ctlcluster 15 main status >/dev/null
su postgres -c "psql -q -v ON_ERROR_STOP=1 -c \"ALTER USER postgres PASSWORD 'postgres'\"" >/dev/null
su postgres -c "psql -q -v ON_ERROR_STOP=1 -c 'SET client_min_messages = warning' -c 'DROP DATABASE IF EXISTS $db' -c 'CREATE DATABASE $db'"
cat db/*.sql stubs/frw_schema.sql | su postgres -c "psql -q -v ON_ERROR_STOP=1 -d $db" >/dev/null
