#!/bin/bash
# Starts 012 obnoTia, the mail-out service, under mono-service (built first). It reads its database from
# 012_obnoTia/src/belroLorDSN.xml / app.config (the SQL Server stand-in on 127.0.0.1:1433, database belroLor: scripts/db-up.sh,
# scripts/db-create.sh) and mails through the SMTP settings there (SMTPServer 127.0.0.1, SMTPPort). Each tick is
# logged in <TempFolder>/ObnoTiaLog.txt (TempFolder setting, /tmp after db-create.sh).
# "obnotia-start.sh stop" stops it. Files under OBNOTIA_RUN (<repo>/.run/obnotia).
set -e
ROOT=$(cd "$(dirname "$0")/.." && pwd)
RUN=${OBNOTIA_RUN:-$ROOT/.run/obnotia}
SRC=$ROOT/012_obnoTia/src
mkdir -p "$RUN"
export MONO_IOMAP=all
if [ -f "$RUN/obnoTia.lock" ]; then
  kill "$(cat "$RUN/obnoTia.lock")" 2>/dev/null || true
  for i in $(seq 1 40); do [ -f "$RUN/obnoTia.lock" ] && kill -0 "$(cat "$RUN/obnoTia.lock")" 2>/dev/null || break; sleep 0.25; done
  rm -f "$RUN/obnoTia.lock"
fi
if [ "${1:-}" = stop ]; then exit 0; fi
dotnet build "$SRC/obnoTia.vbproj" -nologo -v q -clp:ErrorsOnly >/dev/null || dotnet build "$SRC/obnoTia.vbproj" -nologo -v q -clp:ErrorsOnly
cd "$SRC/bin/Debug"
mono-service -d:"$SRC/bin/Debug" -l:"$RUN/obnoTia.lock" -m:obnoTia obnoTia.exe
for i in $(seq 1 40); do [ -s "$RUN/obnoTia.lock" ] && break; sleep 0.25; done
echo "obnoTia started (pid $(cat "$RUN/obnoTia.lock" 2>/dev/null))"
