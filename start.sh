#!/usr/bin/env bash
# Starts the page: MariaDB with the inventory database and its schema, the build, and
# fastcgi-mono-server4 behind nginx on 127.0.0.1:8080.
set -e
cd "$(dirname "$0")"
pgrep -x mariadbd > /dev/null || service mariadb start
mysql -u root <<'SQL'
CREATE DATABASE IF NOT EXISTS inventory CHARACTER SET utf8mb4;
CREATE USER IF NOT EXISTS 'inventory'@'%' IDENTIFIED BY 'inventory';
GRANT ALL ON inventory.* TO 'inventory'@'%';
SQL
mysql -u root inventory < src/App_Data/schema.sql
dotnet build src/App.vbproj

pkill -f fastcgi-mono-server4 && sleep 2 || true
nohup fastcgi-mono-server4 /applications=/:"$PWD/src" /socket=tcp:127.0.0.1:9000 > /tmp/inventory-fastcgi.log 2>&1 &
nginx -p "$PWD/" -c nginx.conf -s reload 2> /dev/null || nginx -p "$PWD/" -c nginx.conf
url="http://127.0.0.1:8080/ImportSupplierMaterialCode.aspx?LangID=2&StaffID=2&StaffRoleID=2&InvenID=1"
for i in $(seq 60); do
    curl -sf -o /dev/null "$url" && break
    sleep 2
done
echo "Open $url"
