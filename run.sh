#!/usr/bin/env bash
# Contact Management page: ./run.sh start | stop | test
#   start  installs what is missing, builds, starts PostgreSQL, fastcgi-mono-server4 and nginx on
#          127.0.0.1 and prints the page's address; they keep running until ./run.sh stop
#   test   the same, then the tests, then stops what it started
# Settings: WEB_PORT (nginx, default 8080), FASTCGI_PORT (fastcgi-mono-server4, default 9000).
# The database, its user and its port are those of the connection string in src/Web.config.
set -euo pipefail
cd "$(dirname "$0")"
ROOT=$PWD
RUN=$ROOT/.run
export WEB_PORT=${WEB_PORT:-8080}
FASTCGI_PORT=${FASTCGI_PORT:-9000}
PACKAGES="mono-fastcgi-server4 libmono-system-web-extensions4.0-cil libmono-system-data4.0-cil nginx postgresql"
PAGE=http://127.0.0.1:$WEB_PORT/FrontDesk/ContactManagement.aspx

setting() { grep -o 'connectionString="[^"]*"' src/Web.config | tr '";' '\n\n' | sed -n "s/^$1=//p"; }
# The PostgreSQL cluster (version and name) that listens on the connection string's port.
cluster() { pg_lsclusters --no-header | awk -v p="$(setting Port)" '$3 == p { print $1 " " $2; exit }'; }

install() {
    local pkg missing=""
    for pkg in $PACKAGES; do
        dpkg -s "$pkg" >/dev/null 2>&1 || missing="$missing $pkg"
    done
    if [ -n "$missing" ]; then
        apt-get update -q
        DEBIAN_FRONTEND=noninteractive apt-get install -y -q --no-install-recommends $missing
    fi
    [ -d node_modules/jquery ] || npm ci --no-audit --no-fund
}

build() {
    dotnet build src/App.vbproj -nologo -v q
    mkdir -p src/resources/JQuery
    cp node_modules/jquery/dist/jquery.min.js src/resources/JQuery/jquery-1.11.3.min.js
}

database() {
    local port=$(setting Port) db=$(setting Database) user=$(setting Username) password=$(setting Password)
    if ! pg_ctlcluster $(cluster) status >/dev/null; then
        pg_ctlcluster $(cluster) start
        touch "$RUN/postgresql-started"
    fi
    local admin="runuser -u postgres -- psql -p $port -v ON_ERROR_STOP=1 -qtA"
    $admin -c "SELECT 1 FROM pg_roles WHERE rolname = '$user'" | grep -q 1 ||
        $admin -c "CREATE ROLE $user LOGIN PASSWORD '$password'"
    $admin -c "SELECT 1 FROM pg_database WHERE datname = '$db'" | grep -q 1 ||
        $admin -c "CREATE DATABASE $db OWNER $user"
    PGOPTIONS=--client-min-messages=warning PGPASSWORD=$password psql -h 127.0.0.1 -p "$port" -U "$user" -d "$db" -v ON_ERROR_STOP=1 -q -f src/ContactManagement.sql
}

serve() {
    nohup fastcgi-mono-server4 --applications=/:"$ROOT/src/" --socket=tcp:127.0.0.1:"$FASTCGI_PORT" \
        > "$RUN/fastcgi.log" 2>&1 &
    echo $! > "$RUN/fastcgi.pid"
    cat > "$RUN/nginx.conf" <<EOF
pid $RUN/nginx.pid;
error_log $RUN/nginx-error.log;
events {}
http {
    access_log $RUN/nginx-access.log;
    server {
        listen 127.0.0.1:$WEB_PORT;
        root $ROOT/src;
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_param PATH_INFO "";
            fastcgi_pass 127.0.0.1:$FASTCGI_PORT;
        }
    }
}
EOF
    nginx -p "$RUN" -e "$RUN/nginx-error.log" -c "$RUN/nginx.conf"
    for _ in $(seq 120); do
        curl -sf -o /dev/null "$PAGE" && return 0
        sleep 1
    done
    echo "The page did not answer; see $RUN/fastcgi.log" >&2
    return 1
}

stop() {
    [ -f "$RUN/nginx.pid" ] && nginx -p "$RUN" -e "$RUN/nginx-error.log" -c "$RUN/nginx.conf" -s stop || true
    [ -f "$RUN/fastcgi.pid" ] && kill "$(cat "$RUN/fastcgi.pid")" 2>/dev/null || true
    rm -f "$RUN/fastcgi.pid"
    if [ -f "$RUN/postgresql-started" ]; then
        pg_ctlcluster $(cluster) stop
        rm -f "$RUN/postgresql-started"
    fi
}

start() {
    mkdir -p "$RUN"
    stop
    install
    build
    database
    serve
}

case "${1:-}" in
    start) start; echo "Contact Management: $PAGE" ;;
    stop) stop ;;
    test) trap stop EXIT; start; dotnet test tests/ContactManagement.Tests/ContactManagement.Tests.vbproj -nologo ;;
    *) echo "usage: ./run.sh start | stop | test" >&2; exit 2 ;;
esac
