#!/usr/bin/env bash
# Installs what is missing, builds the site, loads the schema and starts PostgreSQL,
# fastcgi-mono-server4 and nginx on 127.0.0.1. Prints the page's URL.
set -e
export PGOPTIONS=--client-min-messages=warning
cd "$(dirname "$0")"
if ! dpkg -s mono-complete mono-fastcgi-server4 nginx postgresql curl >/dev/null 2>&1; then
    apt-get update -qq
    DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-complete mono-fastcgi-server4 nginx postgresql curl >/dev/null
fi
dotnet build src/App.vbproj -nologo -v q
pg_ctlcluster 15 main start 2>/dev/null || true
su postgres -c "psql -qc \"CREATE ROLE bloodbank LOGIN PASSWORD 'bloodbank'\"" 2>/dev/null || true
su postgres -c "createdb -O bloodbank bloodbank" 2>/dev/null || true
PGPASSWORD=bloodbank psql -h localhost -U bloodbank -q -f src/App_Data/Schema.sql
mkdir -p run
[ -f run/fastcgi.pid ] && kill "$(cat run/fastcgi.pid)" 2>/dev/null || true
nginx -p "$PWD" -c "$PWD/nginx.conf" -e run/nginx-error.log -s stop 2>/dev/null || true
# PhysicalApplicationPath is "." in Web.config, so the host starts in src/.
(cd src && exec fastcgi-mono-server4 --applications=/:. --socket=tcp:127.0.0.1:9000 >../run/fastcgi.log 2>&1) &
echo $! > run/fastcgi.pid
nginx -p "$PWD" -c "$PWD/nginx.conf" -e run/nginx-error.log
URL="http://127.0.0.1:8088/BBPrintPreview.aspx"
for i in $(seq 60); do curl -sfo /dev/null "$URL" && break; sleep 1; done
echo "$URL?Page=BulkSale&Slno=<sale serial>&dDate=<dd/MM/yyyy>&Hocode=<code>"
