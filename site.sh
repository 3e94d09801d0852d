#!/bin/bash
# The PSI report page's site on 127.0.0.1: PostgreSQL with src/App_Data/schema.sql, Mono's fastcgi-mono-server4 and nginx.
#   ./site.sh start   builds src/App.vbproj, starts the three and prints the page's URL
#   ./site.sh test    starts the site, then builds and runs tests/ against it
#   ./site.sh stop    stops what start started
set -e
cd "$(dirname "$0")"
ROOT=$PWD
RUN=/tmp/psi-report-site
PORT=${PSI_SITE_PORT:-8080}
URL="http://127.0.0.1:$PORT/PF/PFDeptWisePSIReportView.aspx"
DB=patientfeedback

stop() {
    [ -f $RUN/nginx.pid ] && nginx -c $RUN/nginx.conf -s stop 2>/dev/null || true
    [ -f $RUN/fastcgi.pid ] && kill "$(cat $RUN/fastcgi.pid)" 2>/dev/null || true
    rm -f $RUN/*.pid
}

start() {
    dotnet build src/App.vbproj -nologo -v q
    service postgresql start
    if ! runuser -u postgres -- psql -tAc "SELECT 1 FROM pg_roles WHERE rolname = '$DB'" | grep -q 1; then
        runuser -u postgres -- psql -qc "CREATE ROLE $DB LOGIN PASSWORD '$DB'"
    fi
    if ! runuser -u postgres -- psql -tAc "SELECT 1 FROM pg_database WHERE datname = '$DB'" | grep -q 1; then
        runuser -u postgres -- createdb -O $DB $DB
    fi
    PGPASSWORD=$DB PGOPTIONS=--client-min-messages=warning psql -h 127.0.0.1 -U $DB -d $DB -q -f src/App_Data/schema.sql
    stop
    mkdir -p $RUN
    nohup fastcgi-mono-server4 /applications=/:$ROOT/src /socket=tcp:127.0.0.1:9000 > $RUN/fastcgi.log 2>&1 &
    echo $! > $RUN/fastcgi.pid
    cat > $RUN/nginx.conf <<CONF
pid $RUN/nginx.pid;
error_log $RUN/nginx-error.log;
events {}
http {
    access_log off;
    server {
        listen 127.0.0.1:$PORT;
        root $ROOT/src;
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_pass 127.0.0.1:9000;
        }
    }
}
CONF
    nginx -c $RUN/nginx.conf
    for i in $(seq 60); do
        curl -sf -o /dev/null "$URL?Page=" && break
        sleep 1
    done
    echo "The site is up: $URL"
}

case "$1" in
    start) start ;;
    stop) stop ;;
    test) start; PSI_SITE_URL=$URL dotnet test tests/Tests.vbproj -nologo ;;
    *) echo "usage: $0 start|test|stop"; exit 2 ;;
esac
