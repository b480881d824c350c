#!/usr/bin/env bash
# Builds and serves the pre-catheterization page: PostgreSQL, Mono's FastCGI server and nginx, all on loopback.
#   bash site.sh test    installs what is missing, loads db/, builds, starts the site, runs the tests, stops it
#   bash site.sh start   the same without the tests: the site stays up on http://127.0.0.1:8080/
#   bash site.sh stop    stops the servers that start began (the site and PostgreSQL)
set -euo pipefail
cd "$(dirname "$0")"
ROOT=$PWD
RUN=${TMPDIR:-/tmp}/precath-site          # pid files, logs and the database's files
SITE=127.0.0.1:8080
FCGI=127.0.0.1:9000
DBPORT=$(grep -o 'Port=[0-9]*' src/Web.config | cut -d= -f2)
DBNAME=$(grep -o 'Database=[a-z_]*' src/Web.config | cut -d= -f2)
NUGET=${NUGET_PACKAGES:-$HOME/.nuget/packages}

install_missing() {
    local missing=() pkg
    for pkg in mono-complete mono-fastcgi-server4 nginx-light postgresql; do
        dpkg -s "$pkg" >/dev/null 2>&1 || missing+=("$pkg")
    done
    if [ ${#missing[@]} -gt 0 ]; then
        apt-get update -q
        DEBIAN_FRONTEND=noninteractive apt-get install -y -q "${missing[@]}"
    fi
}

# runs a PostgreSQL program (initdb, pg_ctl) as the postgres user
pg() {
    local program=$1
    shift
    runuser -u postgres -- "$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -n 1)/$program" "$@"
}

load_db() {
    mkdir -p "$RUN"
    if [ ! -f "$RUN/pg/PG_VERSION" ]; then
        install -d -o postgres "$RUN/pg"
        pg initdb -D "$RUN/pg" -U postgres --auth=trust >/dev/null
    fi
    if ! pg pg_ctl -D "$RUN/pg" status >/dev/null; then
        pg pg_ctl -D "$RUN/pg" -l "$RUN/pg/server.log" -w -o "-p $DBPORT -c listen_addresses=127.0.0.1 -k /tmp" start >/dev/null
    fi
    sql -c "DROP DATABASE IF EXISTS $DBNAME WITH (FORCE)" -c "CREATE DATABASE $DBNAME"
    sql -d "$DBNAME" -f db/schema.sql -f db/masters.sql -f db/example.sql
}

# runs psql against the site's PostgreSQL server, stopping at the first error
sql() {
    PGOPTIONS='-c client_min_messages=warning' psql -h 127.0.0.1 -p "$DBPORT" -U postgres -q -v ON_ERROR_STOP=1 "$@"
}

stop_site() {
    local name
    for name in nginx fastcgi; do
        if [ -f "$RUN/$name.pid" ]; then
            kill "$(cat "$RUN/$name.pid")" 2>/dev/null || true
            rm -f "$RUN/$name.pid"
        fi
    done
    sleep 1
}

stop() {
    stop_site
    if [ -f "$RUN/pg/postmaster.pid" ]; then
        pg pg_ctl -D "$RUN/pg" -m fast stop >/dev/null
    fi
}

serve() {
    stop_site
    dotnet build src/App.vbproj -nologo -v q -clp:ErrorsOnly
    # Mono compiles each .aspx with vbnc from PATH: src/stubs/vbnc stands in for it.
    PATH="$ROOT/src/stubs:$PATH" nohup fastcgi-mono-server4 /applications=/:"$ROOT/src" \
        /socket=tcp:"${FCGI%:*}":"${FCGI#*:}" >"$RUN/fastcgi.log" 2>&1 &
    echo $! >"$RUN/fastcgi.pid"
    cat >"$RUN/nginx.conf" <<CONF
user root;
pid $RUN/nginx.pid;
error_log $RUN/nginx-error.log;
events {}
http {
    access_log off;
    client_body_temp_path $RUN/nginx-body;
    fastcgi_temp_path $RUN/nginx-fastcgi;
    server {
        listen $SITE;
        root $ROOT/src;
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_param PATH_INFO "";
            fastcgi_pass $FCGI;
        }
    }
}
CONF
    nginx -c "$RUN/nginx.conf"
    local i
    for i in $(seq 120); do
        curl -sf -o /dev/null "http://$SITE/stubs/Login.aspx" && return 0
        sleep 1
    done
    echo "the site did not answer on http://$SITE/" >&2
    return 1
}

case "${1:-}" in
    test)
        install_missing
        load_db
        serve
        trap stop EXIT
        dotnet build tests/Tests.vbproj -nologo -v q -clp:ErrorsOnly
        status=0
        mono "$NUGET/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe" tests/bin/Tests.dll -noshadow |
            tee "$RUN/tests.log" || status=$?
        # the closing line in the plain form "N passed, N failed"
        sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\).*/\1 \2 \3/p' "$RUN/tests.log" |
            awk '{ printf "tests: %d passed, %d failed\n", $1 - $2 - $3, $2 + $3 }'
        exit "$status"
        ;;
    start)
        install_missing
        load_db
        serve
        echo "Sign in (any user and hospital code), then the example patient's page opens:"
        echo "http://$SITE/NS/PrecCatheterization.aspx?Pt_No=PT1001&IpNo=IP5001&DoCode=D001"
        ;;
    stop)
        stop
        ;;
    *)
        echo "usage: bash site.sh test|start|stop" >&2
        exit 2
        ;;
esac
