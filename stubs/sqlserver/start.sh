#!/usr/bin/env bash
# Stand-in for Microsoft SQL Server on this machine, not the product's code.
# Starts the local PostgreSQL cluster, creates the GT database from gt_demo.sql when it is missing, builds
# the TDS server (TdsServer.csproj) and starts it in the background, then waits until its port answers.
#   bash stubs/sqlserver/start.sh             start; harmless (exit 0) when the server already runs
#   bash stubs/sqlserver/start.sh --restart   rebuild and restart the server, keep the database
#   bash stubs/sqlserver/start.sh --fresh     stop the server, drop the database, create it anew, start
#   bash stubs/sqlserver/start.sh --stop      stop the server
# Settings: settings.conf beside this script (TDS_SETTINGS=path names another). Needs root (runs psql as
# the postgres user), Debian's postgresql and the .NET SDK.
set -euo pipefail
here="$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)"
conf="${TDS_SETTINGS:-$here/settings.conf}"
confdir="$(cd "$(dirname "$conf")" && pwd)"
setting() { sed -n "s/^[[:space:]]*$1[[:space:]]*=[[:space:]]*//p" "$conf" | tail -n 1 | sed 's/[[:space:]]*$//'; }
port="$(setting port)"; port="${port:-1433}"
dbname="$(setting database | tr '[:upper:]' '[:lower:]')"; dbname="${dbname:-gt_demo}"
schema="$(setting schema)"; schema="${schema:-gt_demo.sql}"; [[ "$schema" = /* ]] || schema="$confdir/$schema"
pghost="$(setting pg.host)"; pgport="$(setting pg.port)"; pguser="$(setting pg.user)"; pgpass="$(setting pg.password)"
log="$(setting log)"; log="${log:-/tmp/tds-sqlserver.log}"
build="$(setting build)"; build="${build:-/tmp/tds-sqlserver-build}"
pidfile="${log%.log}.pid"
mode="${1:-}"
case "$mode" in ""|--fresh|--restart|--stop) ;; *) echo "usage: $0 [--fresh|--restart|--stop]" >&2; exit 2 ;; esac

port_open() { (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null; }
running() { [ -f "$pidfile" ] && kill -0 "$(cat "$pidfile")" 2>/dev/null; }
as_postgres() { if command -v runuser >/dev/null; then runuser -u postgres -- "$@"; else su postgres -s /bin/sh -c "$(printf '%q ' "$@")"; fi; }
psql_admin() { as_postgres psql -X -q -v ON_ERROR_STOP=1 -p "$pgport" "$@"; }
stop_server() {
    if running; then
        local pid; pid="$(cat "$pidfile")"
        kill "$pid"
        for _ in $(seq 50); do kill -0 "$pid" 2>/dev/null || break; sleep 0.1; done
        kill -0 "$pid" 2>/dev/null && kill -9 "$pid"
        echo "SQL Server stand-in stopped (pid $pid)"
    fi
    rm -f "$pidfile"
}

if [ "$mode" = --stop ]; then stop_server; exit 0; fi
if [ -z "$mode" ] && running && port_open; then
    echo "SQL Server stand-in already runs on 127.0.0.1:$port (pid $(cat "$pidfile"))"; exit 0
fi
stop_server
if port_open; then echo "port $port is taken by another program; not starting the SQL Server stand-in" >&2; exit 1; fi

# PostgreSQL: the newest installed version's cluster "main" (created when missing), started.
ver="$(ls /usr/lib/postgresql | sort -V | tail -n 1)"
pg_lsclusters -h | awk -v v="$ver" '$1==v && $2=="main"' | grep -q . || pg_createcluster "$ver" main >/dev/null
pg_lsclusters -h | awk -v v="$ver" '$1==v && $2=="main" && $4=="online"' | grep -q . || pg_ctlcluster "$ver" main start
for i in $(seq 60); do pg_isready -q -h "$pghost" -p "$pgport" && break; [ "$i" = 60 ] && { echo "PostgreSQL does not answer" >&2; exit 1; }; sleep 0.5; done

# The role the server connects as, and the database.
psql_admin -d postgres -c "DO \$\$BEGIN IF NOT EXISTS (SELECT FROM pg_roles WHERE rolname = '$pguser') THEN CREATE ROLE \"$pguser\" LOGIN SUPERUSER; END IF; END\$\$; ALTER ROLE \"$pguser\" PASSWORD '$pgpass';"
exists="$(as_postgres psql -X -tA -p "$pgport" -d postgres -c "SELECT 1 FROM pg_database WHERE datname = '$dbname'")"
if [ "$mode" = --fresh ] && [ -n "$exists" ]; then
    psql_admin -d postgres -c "DROP DATABASE \"$dbname\" WITH (FORCE)"; exists=""
fi
if [ -z "$exists" ]; then
    [ -f "$schema" ] || { echo "schema file $schema is missing: cannot create database $dbname" >&2; exit 1; }
    psql_admin -d postgres -c "CREATE DATABASE \"$dbname\" OWNER \"$pguser\" ENCODING 'UTF8' TEMPLATE template0"
    if ! PGPASSWORD="$pgpass" psql -X -q -v ON_ERROR_STOP=1 -h "$pghost" -p "$pgport" -U "$pguser" -d "$dbname" -f "$schema" >/dev/null; then
        psql_admin -d postgres -c "DROP DATABASE \"$dbname\" WITH (FORCE)"
        echo "loading $schema failed; database $dbname removed" >&2; exit 1
    fi
    echo "database $dbname created from $schema"
fi

# Build and start the TDS server.
export DOTNET_CLI_TELEMETRY_OPTOUT=1 DOTNET_NOLOGO=1
if ! dotnet publish "$here/TdsServer.csproj" -c Release -o "$build" -v quiet -nologo > "$log.build" 2>&1; then
    cat "$log.build" >&2; echo "building the SQL Server stand-in failed" >&2; exit 1
fi
setsid nohup dotnet "$build/TdsServer.dll" "$conf" > "$log" 2>&1 < /dev/null &
echo $! > "$pidfile"
for i in $(seq 120); do
    if port_open; then echo "SQL Server stand-in runs on 127.0.0.1:$port (pid $(cat "$pidfile"), log $log)"; exit 0; fi
    running || break
    sleep 0.5
done
echo "SQL Server stand-in did not start; its log $log:" >&2; cat "$log" >&2
stop_server; exit 1
