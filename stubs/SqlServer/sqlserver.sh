#!/bin/bash
# Stand-in for Microsoft SQL Server: starts a private PostgreSQL 15 cluster and the TDS listener
# (SqlServer.exe under mono) in front of it, stops both, or loads a T-SQL script through the listener.
#   sqlserver.sh start | stop | load <database> <file.sql>
# Settings (environment): SQLSERVER_PORT (listener, default 1433), SQLSERVER_PGPORT (default 5433),
# SQLSERVER_DATA (folder for the cluster and logs, default /tmp/reportviewer-sqlserver).
set -e
HERE=$(cd "$(dirname "$0")" && pwd)
PGBIN=/usr/lib/postgresql/15/bin
DATA=${SQLSERVER_DATA:-/tmp/reportviewer-sqlserver}
PORT=${SQLSERVER_PORT:-1433}
PGPORT=${SQLSERVER_PGPORT:-5433}
EXE=$HERE/bin/Release/net48/SqlServer.exe

aspg() {
    if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi
}

build() {
    dotnet build "$HERE/SqlServer.vbproj" -c Release -nologo -v q >"${TMPDIR:-/tmp}/sqlserver-build.log" ||
        { cat "${TMPDIR:-/tmp}/sqlserver-build.log" >&2; exit 1; }
}

case "$1" in
start)
    build
    mkdir -p "$DATA"
    [ "$(id -u)" = 0 ] && chown postgres "$DATA"
    [ -f "$DATA/pg/PG_VERSION" ] || aspg "$PGBIN/initdb" -D "$DATA/pg" -U postgres --auth=trust -E UTF8 \
        --locale=C.UTF-8 --locale-provider=icu --icu-locale=en-US >"$DATA/initdb.log"
    aspg "$PGBIN/pg_ctl" -D "$DATA/pg" status >/dev/null || aspg "$PGBIN/pg_ctl" -D "$DATA/pg" -l "$DATA/pg/postgres.log" -w \
        -o "-c listen_addresses=127.0.0.1 -c max_connections=300 -p $PGPORT -k $DATA/pg" start >/dev/null
    if ! { [ -f "$DATA/listener.pid" ] && kill -0 "$(cat "$DATA/listener.pid")" 2>/dev/null; }; then
        nohup mono "$EXE" --port "$PORT" --pgport "$PGPORT" >"$DATA/listener.log" 2>&1 &
        echo $! >"$DATA/listener.pid"
    fi
    for i in $(seq 1 50); do
        (exec 3<>/dev/tcp/127.0.0.1/"$PORT") 2>/dev/null && exit 0
        sleep 0.2
    done
    echo "listener did not start, see $DATA/listener.log" >&2
    exit 1
    ;;
stop)
    if [ -f "$DATA/listener.pid" ]; then
        kill "$(cat "$DATA/listener.pid")" 2>/dev/null || true
        rm -f "$DATA/listener.pid"
    fi
    [ -f "$DATA/pg/postmaster.pid" ] && aspg "$PGBIN/pg_ctl" -D "$DATA/pg" -m fast -w stop >/dev/null
    exit 0
    ;;
load)
    [ -f "$EXE" ] || build
    mono "$EXE" load "$2" "$3" --port "$PORT"
    ;;
*)
    echo "usage: $0 start|stop|load <database> <file.sql>" >&2
    exit 2
    ;;
esac
