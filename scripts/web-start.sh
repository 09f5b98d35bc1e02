#!/bin/bash
# Starts one web part of the suite on a local port: builds the part's bin if needed, copies its
# markup and bin to <repo>/.run/web/<NNN>/site, then starts fastcgi-mono-server4 (ASP.NET on Mono)
# and nginx in front of it, configured from scripts/web/. Starting a part that runs restarts it.
#   usage: bash scripts/web-start.sh <part> [port]
#   part: 003 | 004 | 006 | 014 (or the folder name); default port 8000 + the part's number.
# VB markup compiles through scripts/web/vb/vbnc (the SDK's Roslyn VB compiler).
set -e
ROOT=$(cd "$(dirname "$0")/.." && pwd)
PART=${1:?usage: web-start.sh <part> [port]}
DIR=$(ls -d "$ROOT"/${PART}_*/ "$ROOT"/${PART}/ "$ROOT"/*_${PART}/ 2>/dev/null | head -1)
[ -n "$DIR" ] && [ -d "$DIR/src" ] || { echo "web-start: no part '$PART'"; exit 2; }
DIR=${DIR%/}; NAME=$(basename "$DIR"); NUM=${NAME%%_*}
PORT=${2:-$((8000 + 10#$NUM))}
SRC=$DIR/src
PROJ=$(ls "$SRC"/*.vbproj "$SRC"/*.csproj 2>/dev/null | head -1)
[ -n "$PROJ" ] || { echo "web-start: $NAME has no project file"; exit 2; }
RUN=$ROOT/.run/web/$NUM
SITE=$RUN/site
SOCK=$RUN/fastcgi.sock

mkdir -p "$RUN/tmp"
# 009 joins its file paths with backslashes (temp folder, exports): Mono maps them with MONO_IOMAP.
[ "$NUM" = 009 ] && export MONO_IOMAP=${MONO_IOMAP:-all}

# Build (dotnet build does only what is out of date in the part and the projects it references).
dotnet build "$PROJ" -nologo -v q -clp:ErrorsOnly > "$RUN/build.log" 2>&1 || { cat "$RUN/build.log"; exit 1; }
OUT=$(dotnet msbuild "$PROJ" -nologo -getProperty:TargetPath 2>/dev/null | tail -1)

bash "$ROOT/scripts/web-stop.sh" "$NUM" >/dev/null 2>&1 || true

# The site: the part's markup, config and content files, and bin (the build output).
rm -rf "$SITE"; mkdir -p "$SITE/bin"
(cd "$SRC" && find . \( -name bin -o -name obj -o -name My -o -name Properties \) -prune -o -type f \
   ! -name '*.vb' ! -name '*.cs' ! -name '*proj' ! -name '*.resx' ! -name '*.user' -print) |
while read -r f; do mkdir -p "$SITE/$(dirname "$f")"; cp "$SRC/$f" "$SITE/$f"; done
cp -r "$(dirname "$OUT")"/. "$SITE/bin/"

# The database settings of scripts/db-create.sh, when given, replace those of the part's web.config.
if [ -n "$BELROLOR_DB_SERVER$BELROLOR_DB_NAME$BELROLOR_DB_LOGIN$BELROLOR_DB_PASSWORD" ]; then
  CS="Data Source=${BELROLOR_DB_SERVER:-127.0.0.1};Initial Catalog=${BELROLOR_DB_NAME:-belroLor};User ID=${BELROLOR_DB_LOGIN:-sa};Password=${BELROLOR_DB_PASSWORD:-${SQLSTANDIN_SA_PASSWORD:-StandIn#1433}}"
  CSX=$(printf '%s' "$CS" | sed -e 's/&/\&amp;/g' -e 's/</\&lt;/g' -e 's/"/\&quot;/g')
  for f in "$SITE"/[Ww]eb.config; do
    CSX=$CSX awk '{ if (match($0, /connectionString="Data Source=[^"]*"/))
      $0 = substr($0, 1, RSTART - 1) "connectionString=\"" ENVIRON["CSX"] "\"" substr($0, RSTART + RLENGTH); print }' "$f" > "$f.new"
    mv "$f.new" "$f"
  done
fi

# Settings given as BELROLOR_APPSETTINGS="key=value;key=value" replace those of the part's web.config appSettings.
if [ -n "$BELROLOR_APPSETTINGS" ]; then
  IFS=';' read -ra KVS <<< "$BELROLOR_APPSETTINGS"
  for kv in "${KVS[@]}"; do
    sed -i "s#<add key=\"${kv%%=*}\" value=\"[^\"]*\"#<add key=\"${kv%%=*}\" value=\"${kv#*=}\"#" "$SITE"/[Ww]eb.config
  done
fi

sed -e "s#@RUN@#$RUN#g" -e "s#@SITE@#$SITE#g" -e "s#@SOCK@#$SOCK#g" -e "s#@PORT@#$PORT#g" \
  "$ROOT/scripts/web/nginx.conf.template" > "$RUN/nginx.conf"

# fastcgi-mono-server4 runs in the site folder (the parts resolve some files against it) and finds
# vbnc on its PATH. It watches no files (the site is a copy, remade at each start): Mono's watchers
# each take an inotify instance, of which a user has only 128.
rm -f "$SOCK"
(cd "$SITE" && PATH="$ROOT/scripts/web/vb:$PATH" MONO_MANAGED_WATCHER=disabled exec nohup fastcgi-mono-server4 \
   --applications=/:"$SITE" --socket=unix --filename="$SOCK" --name="$NAME" \
   > "$RUN/fastcgi.log" 2>&1 < /dev/null) &
echo $! > "$RUN/fastcgi.pid"
for i in $(seq 1 60); do [ -S "$SOCK" ] && break; sleep 0.5; done
[ -S "$SOCK" ] || { echo "web-start: fastcgi-mono-server4 did not start"; cat "$RUN/fastcgi.log"; exit 1; }
nginx -c "$RUN/nginx.conf" -g "daemon on;" || { cat "$RUN/nginx-error.log"; exit 1; }
for i in $(seq 1 40); do (exec 3<>/dev/tcp/127.0.0.1/$PORT) 2>/dev/null && break; sleep 0.25; done
echo "$NAME on http://127.0.0.1:$PORT/ (site $SITE, logs $RUN)"
