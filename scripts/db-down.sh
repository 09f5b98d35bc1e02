#!/bin/bash
# Stops the SQL Server stand-in and the PostgreSQL that scripts/db-up.sh started.
ROOT=$(cd "$(dirname "$0")/.." && pwd)
RUN=${SQLSTANDIN_RUN:-$ROOT/.run}
PGBIN=$(ls -d /usr/lib/postgresql/*/bin 2>/dev/null | sort -V | tail -1)
if [ -f "$RUN/sqlserver.pid" ]; then kill "$(cat "$RUN/sqlserver.pid")" 2>/dev/null; rm -f "$RUN/sqlserver.pid"; fi
for PGDIR in "$RUN/pg" "/tmp/sqlstandin-pg-$(echo "$ROOT" | md5sum | cut -c1-8)"; do
  if [ -f "$PGDIR/data/PG_VERSION" ]; then
    if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$PGBIN/pg_ctl" -D "$PGDIR/data" -m fast stop >/dev/null 2>&1
    else "$PGBIN/pg_ctl" -D "$PGDIR/data" -m fast stop >/dev/null 2>&1; fi
  fi
done
exit 0
