#!/bin/bash
# Creates the belroLor database in the SQL Server stand-in (or any SQL Server) from 002's script set
# (002_belroLorSMC/src/SQLScripts), the way the System Management Console's New Installation does.
# An existing database of that name is dropped first.
#   BELROLOR_DB_SERVER (127.0.0.1,1433), BELROLOR_DB_NAME (belroLor),
#   BELROLOR_DB_LOGIN (sa), BELROLOR_DB_PASSWORD (SQLSTANDIN_SA_PASSWORD or StandIn#1433)
set -e
ROOT=$(cd "$(dirname "$0")/.." && pwd)
SERVER=${BELROLOR_DB_SERVER:-127.0.0.1,1433}
DB=${BELROLOR_DB_NAME:-belroLor}
LOGIN=${BELROLOR_DB_LOGIN:-sa}
PW=${BELROLOR_DB_PASSWORD:-${SQLSTANDIN_SA_PASSWORD:-StandIn#1433}}
PROJ=$ROOT/scripts/db-create
EXE=$PROJ/bin/Debug/DbCreate.exe
if [ ! -f "$EXE" ] || [ -n "$(find "$PROJ" -maxdepth 1 \( -name '*.vb' -o -name '*.vbproj' \) -newer "$EXE")" ]; then
  dotnet build "$PROJ/DbCreate.vbproj" -nologo -v q -clp:ErrorsOnly >/dev/null || dotnet build "$PROJ/DbCreate.vbproj" -nologo -v q -clp:ErrorsOnly
fi
exec mono "$EXE" "$ROOT/002_belroLorSMC/src/SQLScripts" "$SERVER" "$DB" "$LOGIN" "$PW"
