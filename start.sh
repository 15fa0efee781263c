#!/usr/bin/env bash
# Installs what is missing, starts MariaDB, loads the database, builds the site and serves it at
# http://127.0.0.1:8080/frm_stockcard.aspx through nginx and fastcgi-mono-server4 in the background.
set -e
cd "$(dirname "$0")"
RUN=${TMPDIR:-/tmp}/stockcard
mkdir -p "$RUN"
pkgs="mono-devel mono-fastcgi-server4 nginx-light mariadb-server odbc-mariadb unixodbc"
export DEBIAN_FRONTEND=noninteractive
apt-get install -y $pkgs >/dev/null || { apt-get update && apt-get install -y $pkgs; }
if ! mariadb -e 'select 1' >/dev/null 2>&1; then
  mkdir -p /run/mysqld && chown mysql:mysql /run/mysqld
  mariadbd-safe >"$RUN/mariadb.log" 2>&1 &
  for i in $(seq 60); do mariadb -e 'select 1' >/dev/null 2>&1 && break; sleep 1; done
fi
mariadb -e "DROP DATABASE IF EXISTS stockcard; CREATE DATABASE stockcard CHARACTER SET utf8mb4;
  CREATE USER IF NOT EXISTS stockcard@localhost IDENTIFIED BY 'stockcard';
  CREATE USER IF NOT EXISTS stockcard@'127.0.0.1' IDENTIFIED BY 'stockcard';
  GRANT ALL ON stockcard.* TO stockcard@localhost; GRANT ALL ON stockcard.* TO stockcard@'127.0.0.1';"
cat db/schema.sql db/sample.sql | mariadb stockcard
dotnet build src/App.vbproj
pkill -f "fastcgi-mono-server4|nginx -c $RUN" && sleep 1
fastcgi-mono-server4 /applications=/:"$PWD/src" /socket=tcp:127.0.0.1:9000 >"$RUN/fastcgi.log" 2>&1 &
cat >"$RUN/nginx.conf" <<CONF
pid $RUN/nginx.pid;
events {}
http {
  server {
    listen 127.0.0.1:8080;
    root $PWD/src;
    location / { fastcgi_pass 127.0.0.1:9000; include /etc/nginx/fastcgi_params; fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name; }
  }
}
CONF
nginx -c "$RUN/nginx.conf" >"$RUN/nginx.log" 2>&1
URL=http://127.0.0.1:8080/frm_stockcard.aspx
for i in $(seq 90); do curl -sf $URL >/dev/null && break; sleep 2; done
curl -sf $URL >/dev/null || { curl -s $URL | grep -m1 exceptionMessage; exit 1; }
echo "Serving $URL"
