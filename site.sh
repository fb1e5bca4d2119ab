#!/usr/bin/env bash
# Builds WebSuite and serves it on this machine: PostgreSQL (the database behind the OleDb
# stand-in), fastcgi-mono-server4 (the ASP.NET host) and nginx in front, all on loopback.
#   ./site.sh start   build, start everything, print the login URL (data is kept between starts)
#   ./site.sh test    build, start on a fresh database, run the tests, stop (stops a started site)
#   ./site.sh stop    stop what start started
set -euo pipefail
ROOT=$(cd "$(dirname "$0")" && pwd)
INI=$ROOT/src/Setting/BQWEBIS2009.ini
ini() { sed -n "s/^$1=//p" "$INI" | tr -d '\r'; }
SERVER=$(ini ServerName)
PGPORT=${SERVER##*,}
DB=$(ini InitialCatalog)
DBUSER=$(ini saUID)
WEBPORT=${WEBSUITE_PORT:-8088}
FCGIPORT=${WEBSUITE_FCGI_PORT:-9088}
PGBIN=/usr/lib/postgresql/15/bin
export MONO_IOMAP=all

install_packages() {
    local missing=()
    for p in mono-complete mono-fastcgi-server4 nginx-light postgresql postgresql-contrib; do
        dpkg -s "$p" >/dev/null 2>&1 || missing+=("$p")
    done
    if [ ${#missing[@]} -gt 0 ]; then
        apt-get update -qq
        DEBIAN_FRONTEND=noninteractive apt-get install -y -qq "${missing[@]}" >/dev/null
    fi
}

build() {
    dotnet build "$ROOT/src/WebSuite.vbproj" -nologo -v q
}

start_db() {  # $1: run folder, $2: "fresh" to start from an empty database
    local run=$1 data=$1/pgdata
    mkdir -p "$run"; chown postgres "$run"
    if [ "${2:-}" = fresh ]; then rm -rf "$data"; fi
    local new=no
    if [ ! -d "$data" ]; then
        runuser -u postgres -- "$PGBIN/initdb" -D "$data" -U "$DBUSER" --auth=trust >/dev/null
        new=yes
    fi
    # Each login keeps a connection for its session: as many as SQL Server takes (32767).
    runuser -u postgres -- "$PGBIN/pg_ctl" -D "$data" -l "$run/postgres.log" -w \
        -o "-p $PGPORT -k $run -c listen_addresses=localhost -c max_connections=32767" start >/dev/null
    if [ $new = yes ]; then
        psql -h localhost -p "$PGPORT" -U "$DBUSER" -d postgres -qc "CREATE DATABASE $DB"
        psql -h localhost -p "$PGPORT" -U "$DBUSER" -d "$DB" -q -v ON_ERROR_STOP=1 \
            -f "$ROOT/stubs/tsql-compat.sql" -f "$ROOT/src/App_Data/schema.sql"
    fi
}

start_web() {  # $1: run folder
    local run=$1
    mkdir -p "$run/nginx"
    cat > "$run/nginx.conf" <<CONF
daemon on;
pid $run/nginx.pid;
error_log $run/nginx-error.log;
events {}
http {
    access_log $run/nginx-access.log;
    client_body_temp_path $run/nginx/body;
    fastcgi_temp_path $run/nginx/fastcgi;
    proxy_temp_path $run/nginx/proxy;
    uwsgi_temp_path $run/nginx/uwsgi;
    scgi_temp_path $run/nginx/scgi;
    include /etc/nginx/mime.types;
    server {
        listen 127.0.0.1:$WEBPORT;
        root $ROOT/src;
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_param PATH_INFO "";
            fastcgi_pass 127.0.0.1:$FCGIPORT;
        }
    }
}
CONF
    # The SMTP server that the mail settings point at: it prints each message it receives.
    local smtpport
    smtpport=$(psql -h localhost -p "$PGPORT" -U "$DBUSER" -d "$DB" -tAc "SELECT ParamValue FROM BQSTable WHERE ParamName = 'SMTPPORTNO' AND UserID = ''")
    setsid python3 -u -W ignore -m smtpd -n -c DebuggingServer "127.0.0.1:$smtpport" >"$run/smtp.log" 2>&1 < /dev/null &
    echo $! > "$run/smtp.pid"
    setsid fastcgi-mono-server4 "/applications=/:$ROOT/src/" "/socket=tcp:127.0.0.1:$FCGIPORT" \
        >"$run/fastcgi.log" 2>&1 < /dev/null &
    echo $! > "$run/fastcgi.pid"
    nginx -c "$run/nginx.conf"
    # The first request compiles the site; wait until it answers.
    for _ in $(seq 1 60); do
        if curl -s -o /dev/null -w '%{http_code}' "http://127.0.0.1:$WEBPORT/Mobile/Default.aspx" | grep -q 200; then return 0; fi
        sleep 1
    done
    echo "The site did not answer; see $run/fastcgi.log" >&2
    return 1
}

stop_all() {  # $1: run folder
    local run=$1
    [ -f "$run/nginx.pid" ] && nginx -c "$run/nginx.conf" -s stop 2>/dev/null || true
    for p in smtp fastcgi; do
        if [ -f "$run/$p.pid" ]; then kill -- -"$(cat "$run/$p.pid")" 2>/dev/null || kill "$(cat "$run/$p.pid")" 2>/dev/null || true; rm -f "$run/$p.pid"; fi
    done
    [ -d "$run/pgdata" ] && runuser -u postgres -- "$PGBIN/pg_ctl" -D "$run/pgdata" -m fast stop >/dev/null 2>&1 || true
}

case "${1:-}" in
start)
    install_packages; build
    stop_all "$ROOT/.run"
    start_db "$ROOT/.run"
    start_web "$ROOT/.run"
    echo "WebSuite is running. Log in at http://127.0.0.1:$WEBPORT/Mobile/Default.aspx"
    ;;
stop)
    stop_all "$ROOT/.run"
    ;;
test)
    install_packages; build
    RUN=$ROOT/.run-test
    # The database port comes from the settings file, so a site started by "start" is stopped first.
    stop_all "$ROOT/.run"
    stop_all "$RUN"
    # The helper that begins behind the licence check is served only while the tests run.
    dotnet build "$ROOT/tests/TestLogin/TestLogin.vbproj" -nologo -v q
    cp "$ROOT/tests/TestLogin/bin/WebSuite.TestLogin.dll" "$ROOT/src/bin/"
    cp "$ROOT/tests/TestLogin/TestLogin.aspx" "$ROOT/src/Mobile/"
    trap 'stop_all "$RUN"; rm -f "$ROOT/src/bin/WebSuite.TestLogin.dll" "$ROOT/src/Mobile/TestLogin.aspx"' EXIT
    start_db "$RUN" fresh
    start_web "$RUN"
    WEBSUITE_URL=http://127.0.0.1:$WEBPORT/ WEBSUITE_SMTP_LOG=$RUN/smtp.log WEBSUITE_DB="Host=localhost;Port=$PGPORT;Database=$DB;Username=$DBUSER" \
        dotnet test "$ROOT/tests/WebSuite.Tests/WebSuite.Tests.vbproj" -nologo "${@:2}"
    ;;
*)
    echo "usage: $0 start|stop|test" >&2; exit 2
    ;;
esac
