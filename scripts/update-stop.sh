#!/bin/bash
# Stops the servers scripts/update-site.sh started (by the process ids it recorded).
ROOT=$(cd "$(dirname "$0")/.." && pwd)
for name in update-site patch-service; do
  pidfile=$ROOT/.run/$name.pid
  if [ -f "$pidfile" ]; then kill "$(cat "$pidfile")" 2>/dev/null; rm -f "$pidfile"; fi
done
bash "$ROOT/scripts/web-stop.sh" stubs/PatchService >/dev/null 2>&1
exit 0
