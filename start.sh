#!/usr/bin/env bash
# Installs what the page needs, builds it, starts PostgreSQL, fastcgi-mono-server4 and nginx,
# and leaves the site serving http://127.0.0.1:8080/EMR_DischargeMaster.aspx.
# "bash start.sh test" starts it on a new database and runs the tests too.
set -euo pipefail
cd "$(dirname "$0")"
root=$PWD
export DEBIAN_FRONTEND=noninteractive
packages="mono-fastcgi-server4 mono-mcs libmono-system-web-extensions4.0-cil libmono-system-web-services4.0-cil libmono-system-data4.0-cil nginx postgresql"
[ "${1:-}" = test ] && packages="$packages chromium chromium-driver"
if ! dpkg -s $packages >/dev/null 2>&1; then
    apt-get update -qq && apt-get install -y -qq --no-install-recommends $packages >/dev/null
fi
(cd src && npm install --no-audit --no-fund --silent)
dotnet build src/App.vbproj -nologo -v q

pg_ctlcluster 15 main start 2>/dev/null || true
psql_pg() { su postgres -c "psql -qtAX $*"; }
[ "$(psql_pg "-c \"SELECT 1 FROM pg_roles WHERE rolname = 'emr'\"")" = 1 ] || psql_pg "-c \"CREATE ROLE emr LOGIN PASSWORD 'emr'\""
[ "${1:-}" = test ] && psql_pg "-c 'DROP DATABASE IF EXISTS emr WITH (FORCE)'"
if [ "$(psql_pg "-c \"SELECT 1 FROM pg_database WHERE datname = 'emr'\"")" != 1 ]; then
    psql_pg "-c 'CREATE DATABASE emr OWNER emr'"
    PGPASSWORD=emr psql -q -h localhost -U emr -d emr -v ON_ERROR_STOP=1 -f src/App_Data/schema.sql
fi

pkill -f fastcgi-mono-server4 || true
[ -f /tmp/emr-nginx.pid ] && nginx -c /tmp/emr-nginx.conf -s stop 2>/dev/null || true
cat > /tmp/emr-nginx.conf <<CONF
pid /tmp/emr-nginx.pid;
events {}
http {
    access_log off;
    error_log /tmp/emr-nginx.log;
    server {
        listen 127.0.0.1:8080;
        root $root/src;
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_param PATH_INFO "";
            fastcgi_pass 127.0.0.1:9000;
        }
    }
}
CONF
sleep 1
nohup fastcgi-mono-server4 /applications=/:"$root/src" /socket=tcp:127.0.0.1:9000 >/tmp/emr-mono.log 2>&1 &
nginx -c /tmp/emr-nginx.conf </dev/null >/dev/null 2>&1
for i in $(seq 60); do
    curl -sf -o /dev/null http://127.0.0.1:8080/EMR_DischargeMaster.aspx && break
    sleep 2
done
echo "serving http://127.0.0.1:8080/EMR_DischargeMaster.aspx"
[ "${1:-}" = test ] || exit 0
dotnet test tests/Tests.vbproj -nologo
