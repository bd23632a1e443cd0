#!/usr/bin/env bash
# Stand-in for the ERP's database server: installs PostgreSQL if missing, starts it, and creates
# the role and the company databases of src/App.config, each loaded from cdn.sql once.
set -euo pipefail
cd "$(dirname "$0")"
if ! command -v pg_ctlcluster >/dev/null; then
  apt-get update && DEBIAN_FRONTEND=noninteractive apt-get install -y postgresql
fi
wersja=$(ls /usr/lib/postgresql | sort -n | tail -1)
pg_lsclusters -h | grep -q "^$wersja main" || pg_createcluster "$wersja" main
pg_ctlcluster "$wersja" main start 2>/dev/null || true
sql() { runuser -u postgres -- psql -v ON_ERROR_STOP=1 -qtA "$@"; }
[ "$(sql -c "SELECT 1 FROM pg_roles WHERE rolname='jk'")" = 1 ] ||
  sql -c "CREATE ROLE jk LOGIN PASSWORD 'jk'"
for baza in jk_firma jk_firma2; do
  if [ "$(sql -c "SELECT 1 FROM pg_database WHERE datname='$baza'")" != 1 ]; then
    sql -c "CREATE DATABASE $baza OWNER jk"
    PGPASSWORD=jk psql -h localhost -U jk -d "$baza" -v ON_ERROR_STOP=1 -q -f cdn.sql
  fi
done
