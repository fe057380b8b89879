#!/usr/bin/env bash
# Prepares the local PostgreSQL database (role and database bk2401 from src/DB), builds and runs all tests.
set -euo pipefail
cd "$(dirname "$0")"
pg_lsclusters -h | awk '{print $1, $2}' | while read -r ver name; do pg_ctlcluster "$ver" "$name" start 2>/dev/null || true; done
sql() { su postgres -c "psql -tAc \"$1\""; }
[ "$(sql "SELECT 1 FROM pg_roles WHERE rolname='bk2401'")" = 1 ] || sql "CREATE ROLE bk2401 LOGIN PASSWORD 'bk2401' CREATEDB"
if [ "$(sql "SELECT 1 FROM pg_database WHERE datname='bk2401'")" != 1 ]; then
  su postgres -c "createdb -O bk2401 bk2401"
  PGPASSWORD=bk2401 psql -h localhost -U bk2401 -d bk2401 -q -v ON_ERROR_STOP=1 -f src/DB/schema.sql -f src/DB/data.sql
fi
dotnet build src
# openbox: a window manager, so that focus moves to each dialog as on a desktop
MONO_IOMAP=all xvfb-run -a -s "-screen 0 1280x1024x24" sh -c 'openbox >/dev/null 2>&1 & dotnet test tests/BK2401.Tests' 2>&1 | tee /tmp/bk2401-test.log
sed -nE 's/.*Failed: +([0-9]+), Passed: +([0-9]+).*/\2 passed, \1 failed/p' /tmp/bk2401-test.log | tail -1
