#!/usr/bin/env bash
# Builds and starts the discharge summary site: PostgreSQL 15 (a cluster of its own under /tmp/emr-pg-*),
# fastcgi-mono-server4 and nginx, all on 127.0.0.1.
#   ./start.sh          build and start; the page is then at http://127.0.0.1:$EMR_PORT/EMR/IPDiscahrgeSummaryDynamicView.aspx
#   ./start.sh stop     stop what it started
#   ./start.sh test     build, start, run the tests, stop
set -euo pipefail
cd "$(dirname "$(readlink -f "$0")")"
ROOT=$PWD
SITE=$ROOT/src
RUN=$ROOT/.run
# the database cluster of this checkout, where the postgres user can reach it wherever the checkout lies
PGDIR=/tmp/emr-pg-$(printf %s "$ROOT" | cksum | cut -d' ' -f1)
EMR_PORT=${EMR_PORT:-8080}
PG_PORT=5433          # the connection string in src/web.config names this port
FCGI_PORT=9001
PGBIN=/usr/lib/postgresql/15/bin
export MONO_IOMAP=all QT_QPA_PLATFORM=offscreen

as_postgres() { (cd / && su postgres -s /bin/sh -c "$*"); }

build() {
    dotnet build "$SITE/App.vbproj" -nologo -v:q
    dotnet build "$ROOT/stubs/SignIn/SignIn.vbproj" -nologo -v:q
    [ -d node_modules/jquery-ui ] || npm ci --no-audit --no-fund
    mkdir -p "$SITE/jqueryui/js" "$SITE/jqueryui/css/cupertino"
    cp node_modules/jquery/dist/jquery.min.js node_modules/jquery-ui/dist/jquery-ui.min.js "$SITE/jqueryui/js/"
    # jQuery UI's theme, at the path of the page's jQuery UI stylesheet link
    cp node_modules/jquery-ui/dist/themes/base/jquery-ui.min.css "$SITE/jqueryui/css/cupertino/jquery-ui-1.10.0.custom.css"
    cp -r node_modules/jquery-ui/dist/themes/base/images "$SITE/jqueryui/css/cupertino/"
}

start_db() {
    mkdir -p "$PGDIR"
    chown postgres:postgres "$PGDIR"
    local fresh=
    if [ ! -f "$PGDIR/data/PG_VERSION" ]; then
        as_postgres "$PGBIN/initdb -D $PGDIR/data -U postgres -A trust -E UTF8 --locale=C.UTF-8 >$PGDIR/initdb.log 2>&1"
        fresh=1
    fi
    as_postgres "$PGBIN/pg_ctl -D $PGDIR/data -l $PGDIR/server.log -w -t 30 -o '-c listen_addresses=127.0.0.1 -p $PG_PORT -k $PGDIR' start" >/dev/null
    if [ -n "$fresh" ]; then
        psql -q -h 127.0.0.1 -p $PG_PORT -U postgres -c 'create database emr'
        psql -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -p $PG_PORT -U postgres -d emr -f "$SITE/App_Data/schema.sql"
    fi
}

start_web() {
    mkdir -p "$RUN/nginx/tmp"
    cat > "$RUN/nginx/nginx.conf" <<EOF
user root;
worker_processes 1;
pid $RUN/nginx/nginx.pid;
error_log $RUN/nginx/error.log;
events { worker_connections 64; }
http {
  access_log $RUN/nginx/access.log;
  client_body_temp_path $RUN/nginx/tmp/body;
  fastcgi_temp_path $RUN/nginx/tmp/fcgi;
  proxy_temp_path $RUN/nginx/tmp/proxy;
  uwsgi_temp_path $RUN/nginx/tmp/uwsgi;
  scgi_temp_path $RUN/nginx/tmp/scgi;
  client_max_body_size 20m;
  server {
    listen 127.0.0.1:$EMR_PORT;
    root $SITE;
    location / {
      fastcgi_pass 127.0.0.1:$FCGI_PORT;
      include /etc/nginx/fastcgi_params;
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_param PATH_INFO "";
    }
  }
}
EOF
    setsid fastcgi-mono-server4 /applications=/:"$SITE" /socket=tcp:127.0.0.1:$FCGI_PORT \
        >"$RUN/fastcgi.log" 2>&1 < /dev/null &
    echo $! > "$RUN/fastcgi.pid"
    nginx -c "$RUN/nginx/nginx.conf"
    for _ in $(seq 120); do
        curl -sf -o /dev/null "http://127.0.0.1:$EMR_PORT/Login.aspx" && break
        sleep 0.5
    done
    echo "EMR site: http://127.0.0.1:$EMR_PORT/EMR/IPDiscahrgeSummaryDynamicView.aspx"
}

stop() {
    [ -f "$RUN/nginx/nginx.pid" ] && kill "$(cat "$RUN/nginx/nginx.pid")" 2>/dev/null || true
    [ -f "$RUN/fastcgi.pid" ] && kill -- -"$(cat "$RUN/fastcgi.pid")" 2>/dev/null || true
    rm -f "$RUN/fastcgi.pid"
    if [ -f "$PGDIR/data/postmaster.pid" ]; then
        as_postgres "$PGBIN/pg_ctl -D $PGDIR/data -m fast -w stop" >/dev/null || true
    fi
}

case "${1:-start}" in
    start) build; start_db; start_web ;;
    stop) stop ;;
    test)
        build
        dotnet build tests/App.Tests/App.Tests.vbproj -nologo -v:q
        stop; start_db
        # each test run starts from an empty database
        psql -q -h 127.0.0.1 -p $PG_PORT -U postgres -c 'drop database emr' -c 'create database emr'
        psql -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -p $PG_PORT -U postgres -d emr -f "$SITE/App_Data/schema.sql"
        start_web
        trap stop EXIT
        set +e
        EMR_URL=http://127.0.0.1:$EMR_PORT dotnet test tests/App.Tests/App.Tests.vbproj --no-build 2>&1 | tee "$RUN/test.log"
        rc=${PIPESTATUS[0]}
        sed -nE 's/^(Passed|Failed)! +- Failed: +([0-9]+), Passed: +([0-9]+), Skipped: +([0-9]+).*/\3 passed, \2 failed, \4 skipped/p' "$RUN/test.log"
        exit $rc ;;
    *) echo "usage: $0 [start|stop|test]" >&2; exit 2 ;;
esac
