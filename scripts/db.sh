#!/usr/bin/env bash
# Starts this checkout's private PostgreSQL cluster on loopback (port 5499, trust) and creates the
# store database (easynet) and the center database (center, owned by CALRIZO's user) from their
# scripts when they are missing. Run as root; source it to get ODBCINI.
set -euo pipefail
root=$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)
export ODBCINI=$root/stubs/odbc.ini
pgbin=$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -n 1)
data=/tmp/easynet-pg-$(echo "$root" | md5sum | cut -c1-8)
pg() { runuser -u postgres -- "$@"; }
if [ ! -f "$data/PG_VERSION" ]; then
  mkdir -p "$data" && chown postgres "$data" && chmod 700 "$data"
  pg "$pgbin/initdb" -A trust -U postgres -E UTF8 --locale=C.UTF-8 -D "$data" >/dev/null
fi
pg "$pgbin/pg_ctl" -D "$data" status >/dev/null ||
  pg "$pgbin/pg_ctl" -D "$data" -l "$data/server.log" -w -o "-h localhost -p 5499 -k $data" start >/dev/null
sql() { psql -h localhost -p 5499 -U postgres -v ON_ERROR_STOP=1 -qtA "$@"; }
if [ -z "$(sql -c "select 1 from pg_database where datname='easynet'")" ]; then
  sql -c "create database easynet" && sql -d easynet -f "$root/003_EasyNET/db/store.sql"
fi
if [ -z "$(sql -c "select 1 from pg_database where datname='center'")" ]; then
  sql -c 'create role "BRIVOVO" login' 2>/dev/null || true
  sql -c 'create database center owner "BRIVOVO"' && psql -h localhost -p 5499 -U BRIVOVO -d center -v ON_ERROR_STOP=1 -q -f "$root/001_CALRIZO/db/center.sql"
fi
