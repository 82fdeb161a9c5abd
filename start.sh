#!/usr/bin/env bash
# Builds the site, starts MariaDB with the schema, fastcgi-mono-server4 and nginx on 127.0.0.1, and prints the page's URL.
set -e
cd "$(dirname "$0")"
mkdir -p tmp
pgrep -x mariadbd >/dev/null || service mariadb start
mysql -e "CREATE DATABASE IF NOT EXISTS pos CHARACTER SET utf8mb4; CREATE USER IF NOT EXISTS 'pos'@'127.0.0.1' IDENTIFIED BY 'pos'; GRANT ALL ON pos.* TO 'pos'@'127.0.0.1';"
mysql pos < db/schema.sql
dotnet build src/App.vbproj
pkill -f fastcgi-mono-server4 || true
[ -f tmp/nginx.pid ] && nginx -p "$PWD" -c host/nginx.conf -s stop && sleep 1
MONO_IOMAP=all nohup fastcgi-mono-server4 /applications=/:"$PWD/src" /socket=tcp:127.0.0.1:9090 > tmp/fastcgi.log 2>&1 &
nginx -p "$PWD" -c host/nginx.conf
url=http://127.0.0.1:8090/Inventory/Report/CRReportSummaryPrepareDocumentFormMaterials.aspx
for i in $(seq 60); do curl -sf -o /dev/null "$url" && break; sleep 2; done
echo "$url"
