#!/bin/bash
# Starts 013 BelroLorScheduler (the Windows service that logs the scheduled calls) under mono-service:
# builds it if needed, copies its bin to <repo>/.run/scheduler, points its belroLorDSN.xml at the
# database (the SQL Server stand-in on 127.0.0.1 unless BELROLOR_DB_* say otherwise) and starts it.
# Starting it while it runs restarts it. It writes its ticks to belroLorSchedulerLog.txt in the
# TempFolder setting of the database (tbl_ApplicationSettings).
#   usage: bash scripts/scheduler-start.sh [stop]
#   BELROLOR_DB_SERVER (127.0.0.1,1433), BELROLOR_DB_NAME (belroLor), BELROLOR_DB_LOGIN (sa),
#   BELROLOR_DB_PASSWORD (SQLSTANDIN_SA_PASSWORD or StandIn#1433)
set -e
ROOT=$(cd "$(dirname "$0")/.." && pwd)
RUN=$ROOT/.run/scheduler
PROJ=$ROOT/013_BelroLorScheduler/src/BelroLorScheduler.vbproj
LOCK=$RUN/BelroLorScheduler.lock
mkdir -p "$RUN"

# Stop the running one, if any.
if [ -f "$LOCK" ]; then
  PID=$(cat "$LOCK" 2>/dev/null || true)
  if [ -n "$PID" ] && kill -0 "$PID" 2>/dev/null; then
    kill "$PID"
    for i in $(seq 1 20); do kill -0 "$PID" 2>/dev/null || break; sleep 0.5; done
  fi
  rm -f "$LOCK"
fi
[ "${1:-}" = "stop" ] && exit 0

dotnet build "$PROJ" -nologo -v q -clp:ErrorsOnly > "$RUN/build.log" 2>&1 || { cat "$RUN/build.log"; exit 1; }
OUT=$(dotnet msbuild "$PROJ" -nologo -getProperty:TargetPath 2>/dev/null | tail -1)
rm -rf "$RUN/bin"; mkdir -p "$RUN/bin"
cp -r "$(dirname "$OUT")"/. "$RUN/bin/"

CS="Data Source=${BELROLOR_DB_SERVER:-127.0.0.1,1433};Initial Catalog=${BELROLOR_DB_NAME:-belroLor};User ID=${BELROLOR_DB_LOGIN:-sa};Password=${BELROLOR_DB_PASSWORD:-${SQLSTANDIN_SA_PASSWORD:-StandIn#1433}};"
CSX=$(printf '%s' "$CS" | sed -e 's/&/\&amp;/g' -e 's/</\&lt;/g' -e 's/"/\&quot;/g')
cat > "$RUN/bin/belroLorDSN.xml" <<XML
<?xml version="1.0" encoding="utf-8"?>
<configuration>
  <connectionStrings>
    <add name="SqlServerConnectionString" connectionString="$CSX" />
  </connectionStrings>
</configuration>
XML
# The DSN fallback of the config says the same.
CSS=$(printf '%s' "$CSX" | sed -e 's/[\/&]/\\&/g')
sed -i "s/<add key=\"DSN\" value=\"[^\"]*\"/<add key=\"DSN\" value=\"$CSS\"/" "$RUN/bin/BelroLorScheduler.exe.config"

# The service's own code joins its folder and belroLorDSN.xml with a backslash.
export MONO_IOMAP=all
cd "$RUN"
mono-service -l:"$LOCK" -d:"$RUN" -m:BelroLorScheduler "$RUN/bin/BelroLorScheduler.exe" > "$RUN/service.log" 2>&1
for i in $(seq 1 20); do [ -s "$LOCK" ] && break; sleep 0.5; done
[ -s "$LOCK" ] || { echo "BelroLorScheduler did not start"; cat "$RUN/service.log"; exit 1; }
echo "BelroLorScheduler running (pid $(cat "$LOCK")), log: belroLorSchedulerLog.txt in the TempFolder setting"
