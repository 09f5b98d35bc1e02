#!/bin/bash
# Brings up the update chain's outside servers on this machine (soldeRaCheck 001, soldeRa 015):
#   - the installer and download site: the folder .run/update-site served over HTTP by a plain static server
#     (python3 -m http.server) on 127.0.0.1:8710
#       installer/version.txt, installer/soldeRa.exe, installer/soldeRa.exe.config.xml   (read by 001)
#       downloads/belroLor/belroLor_<version>.zip                                        (read by 015)
#   - the patch web service stand-in (stubs/PatchService, PatchWebService.asmx) on 127.0.0.1:8711 through the suite's
#     web host (scripts/web-start.sh: nginx + fastcgi-mono-server4), answering NextSRSVersion from the patches in
#     downloads/; when the web host cannot start, the stand-in's own HttpListener host serves the same call.
# The installer folder gets the soldeRa.exe built in 015_soldeRa/src/bin/Debug and its config; the version it
# publishes is that executable's, or PUBLISH_VERSION when set (a different one makes 001 replace soldeRa.exe).
# SAMPLE_PATCH=<version> also puts a small patch of that version in downloads/ (a page for the application folder,
# a script that makes the table tbl_SamplePatch). Does nothing for a server already up. Stop with scripts/update-stop.sh.
set -e
ROOT=$(cd "$(dirname "$0")/.." && pwd)
RUN=$ROOT/.run
SITE=$RUN/update-site
SITE_PORT=${UPDATE_SITE_PORT:-8710}
SERVICE_PORT=${PATCH_SERVICE_PORT:-8711}
APP=belroLor
BUILD=$ROOT/015_soldeRa/src/bin/Debug

port_open() { (exec 3<>/dev/tcp/127.0.0.1/$1) 2>/dev/null; }

mkdir -p "$SITE/installer" "$SITE/downloads/$APP"
if [ ! -f "$BUILD/soldeRa.exe" ]; then
  dotnet build "$ROOT/005_soldeRaStartup/src/soldeRaStartup.vbproj" -nologo -v q -clp:ErrorsOnly
fi
cp "$BUILD/soldeRa.exe" "$SITE/installer/soldeRa.exe"
cp "$BUILD/soldeRa.exe.config" "$SITE/installer/soldeRa.exe.config.xml"
VERSION=${PUBLISH_VERSION:-$(monodis --assembly "$BUILD/soldeRa.exe" | sed -n 's/^Version: *//p')}
printf '%s' "$VERSION" > "$SITE/installer/version.txt"
if [ -n "$SAMPLE_PATCH" ]; then
  python3 - "$SITE/downloads/$APP/${APP}_$SAMPLE_PATCH" "$APP" "$SAMPLE_PATCH" <<'PY'
import sys, zipfile
base, app, ver = sys.argv[1:]
with zipfile.ZipFile(base + ".zip", "w") as z:
    z.writestr(app + "_" + ver + ".xml", "<Patch><PatchInformation><ReleaseNotes>Sample patch " + ver + "</ReleaseNotes></PatchInformation>"
               "<Files><File>samplepatch.htm</File></Files><Scripts><Script>" + app + "_" + ver + ".sql</Script></Scripts></Patch>")
    z.writestr("samplepatch.htm", "<html><body>Sample patch " + ver + "</body></html>")
    z.writestr(app + "_" + ver + ".sql", "CREATE TABLE tbl_SamplePatch (PatchVersion nvarchar(20) NULL)\r\nGO\r\n")
PY
fi

if ! port_open "$SITE_PORT"; then
  nohup python3 -m http.server "$SITE_PORT" --bind 127.0.0.1 --directory "$SITE" >"$RUN/update-site.log" 2>&1 &
  echo $! > "$RUN/update-site.pid"
fi

if ! port_open "$SERVICE_PORT"; then
  if ! PATCH_DOWNLOAD_FOLDER="$SITE/downloads" bash "$ROOT/scripts/web-start.sh" stubs/PatchService "$SERVICE_PORT" >"$RUN/patch-service.log" 2>&1; then
    SVC=$ROOT/stubs/PatchService/src
    if [ ! -f "$SVC/bin/PatchService.exe" ]; then
      dotnet build "$SVC/PatchService.vbproj" -nologo -v q -clp:ErrorsOnly
    fi
    nohup mono "$SVC/bin/PatchService.exe" --port "$SERVICE_PORT" --folder "$SITE/downloads" --application "$APP" \
      >>"$RUN/patch-service.log" 2>&1 &
    echo $! > "$RUN/patch-service.pid"
  fi
fi

for i in $(seq 1 40); do
  if port_open "$SITE_PORT" && port_open "$SERVICE_PORT"; then
    echo "installer site http://127.0.0.1:$SITE_PORT/installer/ (version $VERSION), downloads http://127.0.0.1:$SITE_PORT/downloads/, patch service http://127.0.0.1:$SERVICE_PORT/ixvadorPatchWebService/PatchWebService.asmx"
    exit 0
  fi
  sleep 0.25
done
echo "update site or patch service did not start" >&2; cat "$RUN/update-site.log" "$RUN/patch-service.log" >&2; exit 1
