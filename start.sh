#!/usr/bin/env bash
# Starts the site on this machine: installs what is missing, starts MariaDB with the database and its schema,
# builds, and serves src/ with fastcgi-mono-server4 behind nginx on http://localhost:8080 (left running).
set -e
cd "$(dirname "$0")"
site=$PWD/src run=/tmp/standardparsetting
dpkg -s mono-complete mono-fastcgi-server4 nginx-light mariadb-server >/dev/null 2>&1 ||
  { apt-get update && DEBIAN_FRONTEND=noninteractive apt-get install -y mono-complete mono-fastcgi-server4 nginx-light mariadb-server; }
service mariadb start
mysql -e "CREATE DATABASE IF NOT EXISTS posinventory CHARACTER SET utf8mb4;
  CREATE USER IF NOT EXISTS 'posuser'@'localhost' IDENTIFIED BY 'pospass'; GRANT ALL ON posinventory.* TO 'posuser'@'localhost';"
mysql posinventory < db/schema.sql
dotnet build src -v q -nologo
mkdir -p $run
[ -f $run/nginx.pid ] && kill "$(cat $run/nginx.pid)" 2>/dev/null || true
pkill -f fastcgi-mono-server4 || true
sleep 1
cat > $run/nginx.conf <<CONF
pid $run/nginx.pid;
error_log $run/nginx.log;
events {}
http {
  access_log off;
  server {
    listen 127.0.0.1:8080;
    root $site;
    location / {
      index index.aspx;
      fastcgi_pass 127.0.0.1:9000;
      include /etc/nginx/fastcgi_params;
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_param PATH_INFO "";
    }
  }
}
CONF
PATH=$PWD/stubs:$PATH MONO_IOMAP=all nohup fastcgi-mono-server4 /applications=/:$site/ /socket=tcp:127.0.0.1:9000 > $run/fastcgi.log 2>&1 &
nginx -c $run/nginx.conf
page="http://localhost:8080/StandardPARSetting.aspx?InvenID=1&LangID=2&StaffID=2&StaffRoleID=2"
for i in $(seq 60); do curl -sf -o /dev/null "$page" && break; sleep 2; done
echo "The site runs: $page"
