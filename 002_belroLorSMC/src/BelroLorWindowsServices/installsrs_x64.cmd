#!/bin/sh
# belroLor Windows Services installer, run by the System Management Console (Install Mail Components).
# Installs the services 008 briteLio, 011 dalvaRia, 012 obnoTia and 013 BelroLorScheduler as this machine can:
# each one's build (NNN_name/src/bin/Debug of this checkout) is copied into a folder of its own beside this file,
# to be run with mono-service. Writes what it did to installsrs_output.txt beside this file.
HERE=$(cd "$(dirname "$0")" && pwd)
OUT="$HERE/installsrs_output.txt"
ROOT="$HERE"
while [ "$ROOT" != "/" ] && [ ! -f "$ROOT/BelroLorSuite.sln" ]; do ROOT=$(dirname "$ROOT"); done
: > "$OUT"
FAILED=0
for SERVICE in 008_briteLio 011_dalvaRia 012_obnoTia 013_BelroLorScheduler; do
  BUILD="$ROOT/$SERVICE/src/bin/Debug"
  if ls "$BUILD"/*.exe >/dev/null 2>&1; then
    rm -rf "$HERE/$SERVICE" && mkdir -p "$HERE/$SERVICE" && cp -r "$BUILD"/. "$HERE/$SERVICE"/
    echo "$SERVICE installed in $HERE/$SERVICE (start: mono-service $(ls "$HERE/$SERVICE"/*.exe | head -1))" >> "$OUT"
  else
    echo "$SERVICE is not built ($BUILD): not installed" >> "$OUT"
    FAILED=1
  fi
done
if [ $FAILED = 0 ]; then
  echo "belroLor Windows Services installed successfully." >> "$OUT"
else
  echo "belroLor Windows Services installation failed." >> "$OUT"
fi
