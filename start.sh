#!/bin/bash
# Installs what is missing, builds, starts MariaDB (with the schema), Mono's ASP.NET and nginx,
# then waits for the page. Running it again restarts the site.
set -e
cd "$(dirname "$0")"
root=$PWD
packages="mono-fastcgi-server4 libmono-system-web-extensions4.0-cil libmono-system-data4.0-cil nginx-light mariadb-server curl"
dpkg -s $packages >/dev/null 2>&1 || { apt-get update -q && DEBIAN_FRONTEND=noninteractive apt-get install -y -q $packages; }

dotnet build src/App.vbproj -nologo -v q
cp stubs/Login.aspx src/Login.aspx
mkdir -p .run

if ! mariadb-admin ping >/dev/null 2>&1; then
    mkdir -p /run/mysqld && chown mysql /run/mysqld
    mariadbd-safe >.run/mariadb.log 2>&1 &
    timeout 60 bash -c 'until mariadb-admin ping >/dev/null 2>&1; do sleep 1; done'
fi
mariadb -e "CREATE DATABASE IF NOT EXISTS labresult;
    CREATE USER IF NOT EXISTS 'labresult'@'localhost' IDENTIFIED BY 'labresult';
    GRANT ALL ON labresult.* TO 'labresult'@'localhost';"
mariadb labresult <src/App_Data/schema.sql

pkill -f fastcgi-mono-server4 || true
[ -f .run/nginx.pid ] && nginx -s quit -c "$root/.run/nginx.conf" 2>/dev/null || true
sleep 1
PATH="$root/stubs:$PATH" fastcgi-mono-server4 /applications=/:"$root/src" /socket=tcp:127.0.0.1:9000 \
    >.run/mono.log 2>&1 &
cat >.run/nginx.conf <<CONF
pid $root/.run/nginx.pid;
error_log $root/.run/nginx.log;
events {}
http {
    access_log off;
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
nginx -c "$root/.run/nginx.conf"

url=http://127.0.0.1:8080/LabResult/LabResultAlerts.aspx
timeout 120 bash -c "until curl -sfo /dev/null $url; do sleep 1; done"
echo "$url"
