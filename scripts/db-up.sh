#!/bin/bash
# Brings up the database for the suite: PostgreSQL from its own data folder (.run/pg), then the
# SQL Server stand-in (stubs/SqlServer) listening on 127.0.0.1:1433. Does nothing for what is already up.
#   SQLSTANDIN_PORT (1433), SQLSTANDIN_PGPORT (54329), SQLSTANDIN_RUN (<repo>/.run),
#   SQLSTANDIN_SA_PASSWORD (password of the "sa" login made on first start: StandIn#1433)
set -e
ROOT=$(cd "$(dirname "$0")/.." && pwd)
RUN=${SQLSTANDIN_RUN:-$ROOT/.run}
PORT=${SQLSTANDIN_PORT:-1433}
PGPORT=${SQLSTANDIN_PGPORT:-54329}
SAPW=${SQLSTANDIN_SA_PASSWORD:-StandIn#1433}
PGBIN=$(ls -d /usr/lib/postgresql/*/bin 2>/dev/null | sort -V | tail -1)
PGDIR=$RUN/pg
mkdir -p "$RUN"
# the postgres user must reach the data folder; when the work tree sits where it cannot, keep it in /tmp
if [ "$(id -u)" = 0 ] && ! runuser -u postgres -- test -x "$RUN"; then
  PGDIR=/tmp/sqlstandin-pg-$(echo "$ROOT" | md5sum | cut -c1-8)
fi
PGDATA=$PGDIR/data

port_open() { (exec 3<>/dev/tcp/127.0.0.1/$1) 2>/dev/null; }

# a stand-in already answers (this tree's or another's): nothing to do
if port_open "$PORT"; then exit 0; fi

as_pg() {
  if [ "$(id -u)" = 0 ]; then (cd / && runuser -u postgres -- "$@"); else "$@"; fi
}

mkdir -p "$PGDIR"
if [ "$(id -u)" = 0 ]; then chown postgres "$PGDIR"; chmod 700 "$PGDIR"; fi

if [ ! -f "$PGDATA/PG_VERSION" ]; then
  head -c 18 /dev/urandom | od -An -tx1 | tr -d ' \n' > "$PGDIR/admin.pw"
  chmod 644 "$PGDIR/admin.pw"
  as_pg "$PGBIN/initdb" -D "$PGDATA" -U postgres --pwfile="$PGDIR/admin.pw" -E UTF8 --locale=C.UTF-8 \
    --auth-local=trust --auth-host=scram-sha-256 >"$PGDIR/initdb.log" 2>&1
fi

if as_pg "$PGBIN/pg_ctl" -D "$PGDATA" status >/dev/null 2>&1; then
  PGPORT=$(sed -n 4p "$PGDATA/postmaster.pid")
else
  # another cluster may hold the port: take the next free one
  while port_open "$PGPORT"; do PGPORT=$((PGPORT + 1)); done
  as_pg "$PGBIN/pg_ctl" -D "$PGDATA" -l "$PGDIR/postgres.log" -w -t 60 \
    -o "-p $PGPORT -k $PGDIR -c listen_addresses=127.0.0.1 -c max_connections=300" start >/dev/null
fi

PSQL="$PGBIN/psql -h $PGDIR -p $PGPORT -U postgres -X -q -v ON_ERROR_STOP=1"
# ICU's root collation orders text as SQL Server's default collation does: punctuation ("{ Select Below }") first.
# A database made by an earlier db-up with the C collation is made anew (run db-create.sh again).
PROVIDER=$(as_pg $PSQL -d postgres -tAc "select datlocprovider from pg_database where datname='sqlserver'")
if [ "$PROVIDER" != i ]; then
  [ -z "$PROVIDER" ] || as_pg $PSQL -d postgres -c "drop database sqlserver with (force)"
  as_pg $PSQL -d postgres -c "create database sqlserver template template0 locale_provider icu icu_locale 'und'"
fi
as_pg $PSQL -d postgres -v pw="$SAPW" <<'SQL'
select format('create role sa login password %L', :'pw') where not exists (select 1 from pg_roles where rolname = 'sa') \gexec
SQL

PROJ=$ROOT/stubs/SqlServer
EXE=$PROJ/bin/Debug/SqlServerStandIn.exe
if [ ! -f "$EXE" ] || [ -n "$(find "$PROJ" -maxdepth 1 \( -name '*.vb' -o -name '*.vbproj' \) -newer "$EXE")" ]; then
  dotnet build "$PROJ/SqlServer.vbproj" -nologo -v q >"$RUN/sqlserver-build.log" 2>&1 || { cat "$RUN/sqlserver-build.log"; exit 1; }
fi

PGCONN="Host=127.0.0.1;Port=$PGPORT;Username=postgres;Password=$(cat "$PGDIR/admin.pw");Database=sqlserver;Pooling=false"
SQLSTANDIN_PG="$PGCONN" nohup mono "$EXE" --port "$PORT" >>"$RUN/sqlserver.log" 2>&1 &
echo $! > "$RUN/sqlserver.pid"
for i in $(seq 1 120); do
  if port_open "$PORT"; then exit 0; fi
  if ! kill -0 "$(cat "$RUN/sqlserver.pid")" 2>/dev/null; then tail -40 "$RUN/sqlserver.log"; exit 1; fi
  sleep 0.5
done
echo "SQL Server stand-in did not answer on port $PORT" >&2; tail -40 "$RUN/sqlserver.log"; exit 1
