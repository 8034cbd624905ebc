#!/usr/bin/env bash
# Installs what the page needs, starts MariaDB with the databases, builds the page and serves src/ on http://127.0.0.1:8088/
set -e
top=$(cd "$(dirname "$0")" && pwd)
packages="mono-complete mono-fastcgi-server4 nginx-light mariadb-server fonts-tlwg-loma-ttf poppler-utils"
dpkg -s $packages >/dev/null 2>&1 || { apt-get update; DEBIAN_FRONTEND=noninteractive apt-get install -y $packages; }
mysqladmin ping >/dev/null 2>&1 || service mariadb start
mysql -e "CREATE USER IF NOT EXISTS 'inventory'@'%' IDENTIFIED BY 'inventory'"
for db in inventory inventory_hq; do
  mysql -e "CREATE DATABASE IF NOT EXISTS $db; GRANT ALL ON $db.* TO 'inventory'@'%'"
  mysql $db < "$top/src/schema.sql"
done
dotnet build "$top/src/App.vbproj"
cat > /etc/nginx/sites-enabled/inventory <<CONF
server {
  listen 127.0.0.1:8088;
  root $top/src;
  location / {
    include /etc/nginx/fastcgi_params;
    fastcgi_pass 127.0.0.1:9000;
    fastcgi_param PATH_INFO "";
    fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
  }
}
CONF
nginx -s reload 2>/dev/null || nginx
pkill -f fastcgi-mono-server4 || true
MONO_IOMAP=all nohup fastcgi-mono-server4 /applications=/:$top/src /socket=tcp:127.0.0.1:9000 >/tmp/fastcgi-mono.log 2>&1 &
for i in $(seq 120); do
  [ "$(curl -s -o /dev/null -w '%{http_code}' http://127.0.0.1:8088/Inventory/Report/CRReportTransferDocument.aspx)" = 200 ] && exit 0
  sleep 1
done
echo "the page did not answer; see /tmp/fastcgi-mono.log" >&2; exit 1
