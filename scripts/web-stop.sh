#!/bin/bash
# Stops what scripts/web-start.sh started for one web part (or for every part with "all").
#   usage: bash scripts/web-stop.sh <part|all>
ROOT=$(cd "$(dirname "$0")/.." && pwd)
PART=${1:-all}
if [ "$PART" = all ]; then
  RUNS=$(ls -d "$ROOT"/.run/web/*/ 2>/dev/null)
else
  DIR=$(ls -d "$ROOT"/${PART}_*/ "$ROOT"/${PART}/ "$ROOT"/*_${PART}/ 2>/dev/null | head -1)
  NAME=$(basename "${DIR%/}"); RUNS=$ROOT/.run/web/${NAME%%_*}
fi
for RUN in $RUNS; do
  RUN=${RUN%/}
  [ -f "$RUN/nginx.pid" ] && kill "$(cat "$RUN/nginx.pid")" 2>/dev/null
  if [ -f "$RUN/fastcgi.pid" ]; then
    P=$(cat "$RUN/fastcgi.pid")
    kill "$P" 2>/dev/null
    for i in $(seq 1 20); do kill -0 "$P" 2>/dev/null || break; sleep 0.25; done
    kill -9 "$P" 2>/dev/null
  fi
  rm -f "$RUN/nginx.pid" "$RUN/fastcgi.pid" "$RUN/fastcgi.sock"
done
true
