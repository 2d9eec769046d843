#!/usr/bin/env bash
# Starts the site on http://127.0.0.1:8080/: PostgreSQL (the database and its schema
# are made when missing), the build, and fastcgi-mono-server4 behind nginx.
set -euo pipefail
cd "$(dirname "$0")"
ROOT=$(pwd)

service postgresql start
until runuser -u postgres -- pg_isready -q; do sleep 1; done
if [ -z "$(runuser -u postgres -- psql -tAc "SELECT 1 FROM pg_roles WHERE rolname = 'cas'")" ]; then
    runuser -u postgres -- psql -c "CREATE ROLE cas LOGIN PASSWORD 'cas'"
fi
if [ -z "$(runuser -u postgres -- psql -tAc "SELECT 1 FROM pg_database WHERE datname = 'cas'")" ]; then
    runuser -u postgres -- createdb -O cas cas
    PGPASSWORD=cas psql -h 127.0.0.1 -U cas -d cas -v ON_ERROR_STOP=1 -q -f db/schema.sql
fi

dotnet build src/App.vbproj

pkill -f "fastcgi-mono-server4.*127.0.0.1:9000" || true
[ -f /tmp/cas-nginx.pid ] && nginx -c /tmp/cas-nginx.conf -s quit || true
cat > /tmp/cas-nginx.conf <<CONF
pid /tmp/cas-nginx.pid;
error_log /tmp/cas-nginx-error.log;
events {}
http {
    access_log off;
    server {
        listen 127.0.0.1:8080;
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
setsid fastcgi-mono-server4 /applications=/:"$ROOT/src" /socket=tcp:127.0.0.1:9000 > /tmp/cas-fastcgi.log 2>&1 < /dev/null &
sleep 1
nginx -c /tmp/cas-nginx.conf

for i in $(seq 1 120); do
    if curl -sf -o /dev/null http://127.0.0.1:8080/NS_InfusionTransfusionSummaryPrint.aspx; then
        echo "The site answers at http://127.0.0.1:8080/NS_InfusionTransfusionSummaryPrint.aspx"
        exit 0
    fi
    sleep 1
done
echo "The site did not answer; see /tmp/cas-fastcgi.log" >&2
exit 1
