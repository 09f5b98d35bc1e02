#!/bin/bash
# Starts the versaChat web API stand-in (stubs/VersaChat), which 009's ChatRoom.aspx calls at its versaChatWebAPI
# setting (http://127.0.0.1:8720/versaChat/ in 009's web.config): builds it when out of date and runs it in the
# background on 127.0.0.1:${CHAT_PORT:-8720}. Starting it while it runs restarts it.
#   usage: bash scripts/chat-start.sh [stop]
# The database: the settings of scripts/db-create.sh when given (BELROLOR_DB_SERVER, BELROLOR_DB_NAME, BELROLOR_DB_LOGIN,
# BELROLOR_DB_PASSWORD), else the belroLor database on 127.0.0.1,1433. Its log is <repo>/.run/chat/chat.log.
set -e
ROOT=$(cd "$(dirname "$0")/.." && pwd)
RUN=$ROOT/.run/chat
PROJ=$ROOT/stubs/VersaChat/VersaChat.vbproj
PORT=${CHAT_PORT:-8720}

stop() {
  if [ -f "$RUN/chat.pid" ]; then
    pid=$(cat "$RUN/chat.pid")
    kill "$pid" 2>/dev/null && for i in $(seq 1 40); do kill -0 "$pid" 2>/dev/null || break; sleep 0.25; done
    rm -f "$RUN/chat.pid"
  fi
}

if [ "${1:-}" = stop ]; then stop; exit 0; fi

mkdir -p "$RUN"
dotnet build "$PROJ" -nologo -v q -clp:ErrorsOnly > "$RUN/build.log" 2>&1 || { cat "$RUN/build.log"; exit 1; }
stop
CS="Data Source=${BELROLOR_DB_SERVER:-127.0.0.1,1433};Initial Catalog=${BELROLOR_DB_NAME:-belroLor};User ID=${BELROLOR_DB_LOGIN:-sa};Password=${BELROLOR_DB_PASSWORD:-${SQLSTANDIN_SA_PASSWORD:-StandIn#1433}}"
nohup mono "$ROOT/stubs/VersaChat/bin/VersaChat.exe" --port "$PORT" --connection "$CS" > "$RUN/chat.log" 2>&1 < /dev/null &
echo $! > "$RUN/chat.pid"
for i in $(seq 1 40); do
  if (exec 3<>/dev/tcp/127.0.0.1/$PORT) 2>/dev/null; then echo "versaChat stand-in on http://127.0.0.1:$PORT/versaChat/ (pid $(cat "$RUN/chat.pid"))"; exit 0; fi
  sleep 0.25
done
echo "the versaChat stand-in did not start"; cat "$RUN/chat.log"; exit 1
