#!/usr/bin/env bash
# Builds, serves and tests the Nursing School System on this machine (Debian):
#   ./site.sh install          installs the Debian packages it needs (Mono, its FastCGI server, nginx, MariaDB)
#   ./site.sh start [--fresh]  builds, loads the schema when the database is new (or with --fresh), serves the
#                              site on 127.0.0.1 and prints its address
#   ./site.sh stop             stops the site
#   ./site.sh test             builds and starts the site on a fresh database, runs the tests, stops it
set -euo pipefail
cd "$(dirname "$0")"
ROOT=$PWD
RUN=$ROOT/.run
PORT=${NSS_PORT:-8080}
FCGI_PORT=${NSS_FCGI_PORT:-9000}
DB=nursing_school
export MONO_IOMAP=all

install() {
    local pkgs="curl mono-complete mono-fastcgi-server4 nginx-light mariadb-server libmono-microsoft-web-infrastructure1.0-cil"
    dpkg -s $pkgs >/dev/null 2>&1 && return
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y $pkgs
}

stop() {
    [ -f "$RUN/nginx.pid" ] && nginx -c "$RUN/nginx.conf" -s stop 2>/dev/null || true
    [ -f "$RUN/fastcgi.pid" ] && kill "$(cat "$RUN/fastcgi.pid")" 2>/dev/null || true
    rm -f "$RUN/nginx.pid" "$RUN/fastcgi.pid"
}

start() {
    mkdir -p "$RUN/tmp"
    dotnet build src/NursingSchoolSystem.vbproj -nologo -v q
    mysqladmin ping >/dev/null 2>&1 || service mariadb start
    if [ "${1:-}" = "--fresh" ] || ! mysql -e "USE $DB" 2>/dev/null; then
        mysql -e "DROP DATABASE IF EXISTS $DB; CREATE DATABASE $DB"
        mysql "$DB" < src/App_Data/schema.sql
    fi
    mysql -e "CREATE USER IF NOT EXISTS 'nss'@'localhost' IDENTIFIED BY 'nss'; GRANT ALL ON $DB.* TO 'nss'@'localhost'"
    stop
    nohup fastcgi-mono-server4 /applications=/:"$ROOT/src" /socket=tcp:127.0.0.1:$FCGI_PORT >"$RUN/fastcgi.log" 2>&1 &
    echo $! >"$RUN/fastcgi.pid"
    cat >"$RUN/nginx.conf" <<CONF
pid $RUN/nginx.pid;
error_log $RUN/nginx-error.log;
events {}
http {
    access_log off;
    client_body_temp_path $RUN/tmp/body;
    fastcgi_temp_path $RUN/tmp/fastcgi;
    proxy_temp_path $RUN/tmp/proxy;
    uwsgi_temp_path $RUN/tmp/uwsgi;
    scgi_temp_path $RUN/tmp/scgi;
    client_max_body_size 20m;
    server {
        listen 127.0.0.1:$PORT;
        root $ROOT/src;
        location = / { rewrite ^ /Default.aspx last; }
        location ^~ /App_Data/ { return 404; }
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_param PATH_INFO "";
            fastcgi_pass 127.0.0.1:$FCGI_PORT;
        }
    }
}
CONF
    nginx -c "$RUN/nginx.conf"
    for _ in $(seq 1 60); do
        curl -sf -o /dev/null "http://127.0.0.1:$PORT/Login.aspx" && break
        sleep 2
    done
    echo "Nursing School System: http://127.0.0.1:$PORT/"
}

case "${1:-}" in
    install) install ;;
    start) start "${2:-}" ;;
    stop) stop ;;
    test)
        start --fresh
        trap stop EXIT
        NSS_URL="http://127.0.0.1:$PORT/" dotnet test tests/NursingSchoolSystem.Tests -nologo
        ;;
    *) sed -n '2,7p' "$0"; exit 2 ;;
esac
