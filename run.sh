#!/bin/bash
# ./run.sh start: builds the site, starts MariaDB and the web host on 127.0.0.1 and prints the page's URL.
# ./run.sh test:  the same, then runs the tests against the running site.
set -e
cd "$(dirname "$0")"
PORT=${PORT:-8080}
FCGI_PORT=${FCGI_PORT:-9000}
URL="http://127.0.0.1:$PORT/settingKDSTableZone.aspx"

service mariadb start > /dev/null
mariadb -e "CREATE DATABASE IF NOT EXISTS kdssetting;
  CREATE USER IF NOT EXISTS 'kdsuser'@'localhost' IDENTIFIED BY 'kdspass';
  GRANT ALL ON kdssetting.* TO 'kdsuser'@'localhost';"
mariadb kdssetting < db/schema.sql

dotnet build src/App.vbproj -nologo -v q

pkill -f "fastcgi-mono-server4.exe /applications=/:$PWD/src " || true
if [ -f /tmp/kds-nginx.pid ]; then kill "$(cat /tmp/kds-nginx.pid)" 2> /dev/null || true; sleep 1; fi
fastcgi-mono-server4 /applications=/:$PWD/src /socket=tcp:127.0.0.1:$FCGI_PORT > /tmp/kds-fastcgi.log 2>&1 &
cat > /tmp/kds-nginx.conf <<CONF
pid /tmp/kds-nginx.pid;
error_log /tmp/kds-nginx-error.log;
events {}
http {
  access_log off;
  server {
    listen 127.0.0.1:$PORT;
    root $PWD/src;
    location / {
      fastcgi_pass 127.0.0.1:$FCGI_PORT;
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
    }
  }
}
CONF
nginx -c /tmp/kds-nginx.conf
for i in $(seq 60); do curl -sf -o /dev/null "$URL" && break; sleep 2; done

if [ "$1" = test ]; then
  SITE_URL="$URL" SITE_DIR="$PWD/src" dotnet test tests/Tests.vbproj -nologo
else
  echo "$URL"
fi
