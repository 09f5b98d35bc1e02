#!/bin/bash
# Starts the System Management Console (002) against the SQL Server stand-in; run it under X, e.g.
#   xvfb-run -a bash scripts/smc-start.sh
# Brings the stand-in up (scripts/db-up.sh), gives Mono's registry what the console reads at start
# (scripts/smc-registry.sh) and builds the console when it is not built yet.
set -e
ROOT=$(cd "$(dirname "$0")/.." && pwd)
bash "$ROOT/scripts/db-up.sh"
bash "$ROOT/scripts/smc-registry.sh"
OUT=$ROOT/002_belroLorSMC/src/bin/Debug
if [ ! -f "$OUT/belroLor-SMC.exe" ]; then
  dotnet build "$ROOT/002_belroLorSMC/src/belroLorSMC.vbproj" -nologo -v q -clp:ErrorsOnly
fi
cd "$OUT"
MONO_IOMAP=all exec mono belroLor-SMC.exe "$@"
