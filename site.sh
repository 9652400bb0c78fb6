#!/usr/bin/env bash
# Builds and runs the IP receipt site on 127.0.0.1: its own PostgreSQL 15 cluster (under .run/,
# loaded with db/*.sql), fastcgi-mono-server4 serving src/, and nginx in front of it.
#   ./site.sh         build, start, print the page's URL; Ctrl-C stops it all
#   ./site.sh stop    stop what a running ./site.sh started
#   ./site.sh test    build, start, run the tests, stop
# Ports: WEB_PORT (default 8080), FASTCGI_PORT (default 9010); PostgreSQL's is the one in src/web.config.
set -euo pipefail
ROOT=$(cd "$(dirname "$0")" && pwd)
RUN=$ROOT/.run
WEB_PORT=${WEB_PORT:-8080}
FASTCGI_PORT=${FASTCGI_PORT:-9010}
PG_PORT=$(sed -n 's/.*Port=\([0-9]*\);.*/\1/p' "$ROOT/src/web.config")
PG_BIN=/usr/lib/postgresql/15/bin
PG_DATA=$RUN/pg
AS_PG=()
if [ "$(id -u)" = 0 ]; then
    AS_PG=(runuser -u postgres --)
    # PostgreSQL won't run as root; its user must reach the data folder.
    mkdir -p "$RUN"
    "${AS_PG[@]}" test -x "$RUN" || PG_DATA=/var/tmp/receipt-site-pg
fi
URL="http://127.0.0.1:$WEB_PORT/IP/PrintReceipt.aspx"

build() {
    (cd "$ROOT" && npm install --no-audit --no-fund --silent)
    mkdir -p "$ROOT/src/jqueryui/js"
    cp "$ROOT/node_modules/jquery/jquery.js" "$ROOT/src/jqueryui/js/jquery-1.9.0.js"
    dotnet build "$ROOT/src/App.vbproj" -nologo -v q
}

stop() {
    [ -f "$RUN/nginx.pid" ] && nginx -p "$RUN" -c "$RUN/nginx.conf" -s quit 2>/dev/null || true
    [ -f "$RUN/fastcgi.pid" ] && kill "$(cat "$RUN/fastcgi.pid")" 2>/dev/null || true
    rm -f "$RUN/fastcgi.pid"
    [ -f "$PG_DATA/postmaster.pid" ] && "${AS_PG[@]}" "$PG_BIN/pg_ctl" -D "$PG_DATA" -m fast -w stop >/dev/null || true
}

running() {
    { [ -f "$RUN/fastcgi.pid" ] && kill -0 "$(cat "$RUN/fastcgi.pid")" 2>/dev/null; } ||
        "${AS_PG[@]}" "$PG_BIN/pg_ctl" -D "$PG_DATA" status >/dev/null 2>&1
}

start() {
    if running; then echo "the site is already running: ./site.sh stop first" >&2; exit 1; fi
    trap stop EXIT
    mkdir -p "$RUN/nginx"
    if [ ! -f "$PG_DATA/PG_VERSION" ]; then
        mkdir -p "$PG_DATA"
        if [ "$(id -u)" = 0 ]; then chown postgres "$PG_DATA"; fi
        "${AS_PG[@]}" "$PG_BIN/initdb" -D "$PG_DATA" -U postgres --auth=trust >/dev/null
    fi
    "${AS_PG[@]}" "$PG_BIN/pg_ctl" -D "$PG_DATA" -l "$PG_DATA/server.log" -w \
        -o "-p $PG_PORT -c listen_addresses=127.0.0.1 -c unix_socket_directories=''" start >/dev/null
    local PSQL=(env PGOPTIONS=-cclient_min_messages=warning psql -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -p "$PG_PORT" -U postgres)
    "${PSQL[@]}" -d postgres -c "DROP DATABASE IF EXISTS hms" -c "CREATE DATABASE hms"
    for f in "$ROOT"/db/schema.sql "$ROOT"/db/sample.sql; do "${PSQL[@]}" -d hms -f "$f" >/dev/null; done

    MONO_IOMAP=all fastcgi-mono-server4 /applications=/:"$ROOT/src" /socket=tcp:127.0.0.1:"$FASTCGI_PORT" \
        >"$RUN/fastcgi.log" 2>&1 &
    echo $! >"$RUN/fastcgi.pid"

    cat >"$RUN/nginx.conf" <<CONF
pid $RUN/nginx.pid;
error_log $RUN/nginx/error.log;
events {}
http {
    access_log off;
    client_body_temp_path $RUN/nginx/body;
    fastcgi_temp_path $RUN/nginx/fastcgi;
    proxy_temp_path $RUN/nginx/proxy;
    uwsgi_temp_path $RUN/nginx/uwsgi;
    scgi_temp_path $RUN/nginx/scgi;
    server {
        listen 127.0.0.1:$WEB_PORT;
        root $ROOT/src;
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_pass 127.0.0.1:$FASTCGI_PORT;
        }
    }
}
CONF
    nginx -p "$RUN" -c "$RUN/nginx.conf"
    for _ in $(seq 60); do
        code=$(curl -s -o /dev/null -w '%{http_code}' "$URL" || true)
        if [ "$code" != 000 ] && [ "$code" != 502 ]; then return 0; fi
        sleep 1
    done
    echo "the site did not answer at $URL: see $RUN/fastcgi.log" >&2
    return 1
}

case "${1:-start}" in
    stop)
        stop ;;
    test)
        build
        start
        SITE_URL="$URL" SITE_LOG="$ROOT/src/App_Data/ErrorLog.txt" dotnet test "$ROOT/tests/Tests.vbproj" -nologo ;;
    start)
        build
        start
        echo "The site is up: $URL?slno=1&billno= (log: src/App_Data/ErrorLog.txt). Ctrl-C stops it."
        trap 'exit 0' INT TERM
        while kill -0 "$(cat "$RUN/fastcgi.pid" 2>/dev/null)" 2>/dev/null; do sleep 1; done ;;
    *)
        echo "usage: $0 [start|stop|test]" >&2; exit 2 ;;
esac
