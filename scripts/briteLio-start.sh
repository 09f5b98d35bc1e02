#!/bin/bash
# Starts 008 briteLio, the CRM correspondence mailer, under mono-service (built first). It reads its database from
# 008_briteLio/src/belroLorDSN.xml / app.config (the SQL Server stand-in on 127.0.0.1:1433, database belroLor: scripts/db-up.sh,
# scripts/db-create.sh) and mails through the CRM SMTP settings there (CRMMailServer 127.0.0.1, CRMSMTPServerPort). Each tick is
# logged in <TempFolder>/briteLioLog.txt (TempFolder setting, /tmp after db-create.sh).
# "briteLio-start.sh stop" stops it. Files under BRITELIO_RUN (<repo>/.run/britelio).
set -e
ROOT=$(cd "$(dirname "$0")/.." && pwd)
RUN=${BRITELIO_RUN:-$ROOT/.run/britelio}
SRC=$ROOT/008_briteLio/src
mkdir -p "$RUN"
export MONO_IOMAP=all
if [ -f "$RUN/briteLio.lock" ]; then
  kill "$(cat "$RUN/briteLio.lock")" 2>/dev/null || true
  for i in $(seq 1 40); do [ -f "$RUN/briteLio.lock" ] && kill -0 "$(cat "$RUN/briteLio.lock")" 2>/dev/null || break; sleep 0.25; done
  rm -f "$RUN/briteLio.lock"
fi
if [ "${1:-}" = stop ]; then exit 0; fi
dotnet build "$SRC/briteLio.vbproj" -nologo -v q -clp:ErrorsOnly >/dev/null || dotnet build "$SRC/briteLio.vbproj" -nologo -v q -clp:ErrorsOnly
cd "$SRC/bin/Debug"
mono-service -d:"$SRC/bin/Debug" -l:"$RUN/briteLio.lock" -m:briteLio briteLio.exe
for i in $(seq 1 40); do [ -s "$RUN/briteLio.lock" ] && break; sleep 0.25; done
echo "briteLio started (pid $(cat "$RUN/briteLio.lock" 2>/dev/null))"
