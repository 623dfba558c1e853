#!/usr/bin/env bash
# Care desk Patient Search.
#   bash run.sh start   install what is missing, build, start PostgreSQL (schema + stubs' data), fastcgi-mono-server4 and nginx
#   bash run.sh stop    stop what start started
#   bash run.sh test    the same on other ports with the tests' data, run the tests, stop
set -euo pipefail
ROOT=$(cd "$(dirname "$0")" && pwd)
PGBIN=/usr/lib/postgresql/15/bin
export DOTNET_CLI_TELEMETRY_OPTOUT=1 DOTNET_NOLOGO=1

install() {
    local need=()
    for p in mono-devel mono-fastcgi-server4 nginx-light postgresql; do
        dpkg -s "$p" >/dev/null 2>&1 || need+=("$p")
    done
    if [ ${#need[@]} -gt 0 ]; then
        apt-get update -q
        DEBIAN_FRONTEND=noninteractive apt-get install -y -q "${need[@]}"
    fi
    [ -d "$ROOT/src/node_modules/jquery" ] || npm install --prefix "$ROOT/src" --no-audit --no-fund
    dotnet build "$ROOT/src/App.vbproj" -nologo -v q
}

# pg_start RUNDIR PORT DATAFILE: a new cluster on 127.0.0.1:PORT, database caredesk with the schema and the data
pg_start() {
    local dir=$1/pg port=$2
    rm -rf "$dir"; mkdir -p "$dir"; chown postgres "$dir"
    su postgres -c "$PGBIN/initdb -D $dir/data -A trust -U postgres" >/dev/null
    su postgres -c "$PGBIN/pg_ctl -D $dir/data -l $dir/log -w -o '-p $port -k $dir -c listen_addresses=127.0.0.1' start" >/dev/null
    psql -q -h 127.0.0.1 -p "$port" -U postgres -c "CREATE DATABASE caredesk"
    psql -q -h 127.0.0.1 -p "$port" -U postgres -d caredesk -v ON_ERROR_STOP=1 -f "$ROOT/src/App_Data/schema.sql" -f "$3"
}

# site_start RUNDIR FCGIPORT HTTPPORT: fastcgi-mono-server4 serving src/ behind nginx on 127.0.0.1:HTTPPORT
site_start() {
    local run=$1
    fastcgi-mono-server4 /applications=/:"$ROOT/src/" /socket=tcp:127.0.0.1:"$2" >"$run/fcgi.log" 2>&1 &
    echo $! >"$run/fcgi.pid"
    cat >"$run/nginx.conf" <<CONF
pid $run/nginx.pid;
error_log $run/nginx.log;
events {}
http {
    access_log off;
    server {
        listen 127.0.0.1:$3;
        root $ROOT/src;
        location / {
            fastcgi_pass 127.0.0.1:$2;
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
        }
    }
}
CONF
    nginx -c "$run/nginx.conf"
    for _ in $(seq 120); do
        curl -sf "http://127.0.0.1:$3/ErrorForm.aspx" >/dev/null && return 0
        sleep 1
    done
    echo "the site did not answer; see $run/fcgi.log" >&2
    return 1
}

stop() {
    local run=$1
    [ -f "$run/nginx.pid" ] && nginx -c "$run/nginx.conf" -s stop 2>/dev/null || true
    [ -f "$run/fcgi.pid" ] && kill "$(cat "$run/fcgi.pid")" 2>/dev/null || true
    [ -d "$run/pg/data" ] && su postgres -c "$PGBIN/pg_ctl -D $run/pg/data -m fast stop" >/dev/null 2>&1 || true
    rm -f "$run/nginx.pid" "$run/fcgi.pid"
}

case "${1:-}" in
start)
    RUN=/tmp/caredesk-site
    install
    stop "$RUN"; mkdir -p "$RUN"
    pg_start "$RUN" 54320 "$ROOT/stubs/data.sql"
    site_start "$RUN" 9100 8080
    echo "Patient Search is served at http://127.0.0.1:8080/CareDesk/PatientSearch.aspx"
    echo "Sign in with the stand-in: http://127.0.0.1:8080/SignIn.aspx?UserCode=NURSE1&UserName=Nurse&HoCode=H1&DoCode="
    echo "Stop with: bash run.sh stop"
    ;;
stop)
    stop /tmp/caredesk-site
    ;;
test)
    RUN=/tmp/caredesk-test
    install
    dotnet build "$ROOT/tests/Tests.vbproj" -nologo -v q
    stop "$RUN"; mkdir -p "$RUN"
    trap 'stop "$RUN"' EXIT
    export CAREDESK_DB="Host=127.0.0.1;Port=54330;Database=caredesk;Username=postgres"
    export CAREDESK_URL="http://127.0.0.1:8090"
    pg_start "$RUN" 54330 "$ROOT/tests/data.sql"
    site_start "$RUN" 9110 8090
    dotnet test "$ROOT/tests/Tests.vbproj" --no-build -nologo
    ;;
*)
    echo "usage: bash run.sh start|stop|test" >&2
    exit 2
    ;;
esac
