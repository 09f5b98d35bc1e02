#!/bin/bash
# Starts 011 dalvaRia, the mail-in service, under mono-service: builds it when out of date, copies the build to
# <repo>/.run/dalvaria/bin and starts it there in the background. Starting it while it runs restarts it.
#   usage: bash scripts/dalvaria-start.sh [stop]
# The database: the settings of scripts/db-create.sh when given (BELROLOR_DB_SERVER, BELROLOR_DB_NAME, BELROLOR_DB_LOGIN,
# BELROLOR_DB_PASSWORD) replace those of its belroLorDSN.xml and app.config (the belroLor database on 127.0.0.1,1433).
# The mailbox and the rest come from tbl_ApplicationSettings (MailboxProtocol 1 = POP3 / 2 = IMAP, MailServer,
# MailboxPort, MailboxProfile, MailboxPassword; scripts/mail-up.sh serves POP3 on 1110 and IMAP on 1143).
# It logs every tick to DalvaRiaLog.txt in the TempFolder setting (/tmp on a new database); mono-service's own
# messages go to <repo>/.run/dalvaria/service.log.
set -e
ROOT=$(cd "$(dirname "$0")/.." && pwd)
RUN=$ROOT/.run/dalvaria
PROJ=$ROOT/011_dalvaRia/src/dalvaRia.vbproj
LOCK=$RUN/dalvaria.lock
# The service builds Windows paths (TempFolder & "\", "\HD..." attachment files): Mono maps them.
export MONO_IOMAP=all

stop() {
  if [ -f "$LOCK" ]; then
    pid=$(cat "$LOCK" 2>/dev/null || true)
    if [ -n "$pid" ] && kill -0 "$pid" 2>/dev/null; then
      kill "$pid"
      for i in $(seq 1 40); do kill -0 "$pid" 2>/dev/null || break; sleep 0.25; done
    fi
    rm -f "$LOCK"
  fi
}

if [ "${1:-}" = stop ]; then stop; exit 0; fi

mkdir -p "$RUN"
dotnet build "$PROJ" -nologo -v q -clp:ErrorsOnly > "$RUN/build.log" 2>&1 || { cat "$RUN/build.log"; exit 1; }
OUT=$(dirname "$(dotnet msbuild "$PROJ" -nologo -getProperty:TargetPath 2>/dev/null | tail -1)")

stop
rm -rf "$RUN/bin"; mkdir -p "$RUN/bin"
cp -r "$OUT"/. "$RUN/bin/"

if [ -n "$BELROLOR_DB_SERVER$BELROLOR_DB_NAME$BELROLOR_DB_LOGIN$BELROLOR_DB_PASSWORD" ]; then
  CS="Data Source=${BELROLOR_DB_SERVER:-127.0.0.1,1433};Initial Catalog=${BELROLOR_DB_NAME:-belroLor};User ID=${BELROLOR_DB_LOGIN:-sa};Password=${BELROLOR_DB_PASSWORD:-${SQLSTANDIN_SA_PASSWORD:-StandIn#1433}};"
  CSX=$(printf '%s' "$CS" | sed -e 's/&/\&amp;/g' -e 's/</\&lt;/g' -e 's/"/\&quot;/g' -e 's/[|\\]/\\&/g')
  sed -i -E "s|(name=\"SqlServerConnectionString\" connectionString=\")[^\"]*|\1$CSX|" "$RUN/bin/belroLorDSN.xml"
  sed -i -E "s|(key=\"DSN\" value=\")[^\"]*|\1$CSX|" "$RUN/bin/dalvaRia.exe.config"
fi

cd "$RUN/bin"
mono-service -d:"$RUN/bin" -l:"$LOCK" -m:DalvaRia dalvaRia.exe > "$RUN/service.log" 2>&1
for i in $(seq 1 40); do
  if [ -s "$LOCK" ] && kill -0 "$(cat "$LOCK")" 2>/dev/null; then echo "dalvaRia started (pid $(cat "$LOCK"))"; exit 0; fi
  sleep 0.25
done
echo "dalvaRia did not start"; cat "$RUN/service.log"; exit 1
