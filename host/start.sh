#!/usr/bin/env bash
# Starts the reservation page: MariaDB (when not running), a fresh database with the schema and
# the sample data, the build, and fastcgi-mono-server4 behind nginx on 127.0.0.1.
# "bash host/start.sh stop" stops the page's host (MariaDB keeps running).
set -e
cd "$(dirname "$0")/.."
top=$(pwd)
fcgipid=/tmp/promisereserve-fastcgi.pid
stop_host() {
  [ -f "$fcgipid" ] && kill "$(cat "$fcgipid")" 2>/dev/null || true
  rm -f "$fcgipid"
  nginx -p "$top/" -c host/nginx.conf -s stop 2>/dev/null || true
}
if [ "${1:-}" = stop ]; then stop_host; exit 0; fi

if ! mysqladmin ping >/dev/null 2>&1; then
  mkdir -p /run/mysqld && chown mysql /run/mysqld
  (mysqld_safe >/tmp/promisereserve-mysqld.log 2>&1 &)
  for i in $(seq 60); do mysqladmin ping >/dev/null 2>&1 && break; sleep 1; done
fi
mysql <<'SQL'
DROP DATABASE IF EXISTS promisereserve;
CREATE DATABASE promisereserve CHARACTER SET utf8mb4;
CREATE USER IF NOT EXISTS 'reserve'@'127.0.0.1' IDENTIFIED BY 'reserve-pw';
CREATE USER IF NOT EXISTS 'reserve'@'localhost' IDENTIFIED BY 'reserve-pw';
GRANT ALL ON promisereserve.* TO 'reserve'@'127.0.0.1';
GRANT ALL ON promisereserve.* TO 'reserve'@'localhost';
SQL
mysql promisereserve <src/Reserve.schema.sql
mysql promisereserve <src/Reserve.sample.sql

dotnet build src/pRoMiSeReserve.vbproj -nologo -v q
stop_host
nohup fastcgi-mono-server4 /applications=/:"$top/src/" /socket=tcp:127.0.0.1:9000 \
  >/tmp/promisereserve-fastcgi.log 2>&1 &
echo $! >"$fcgipid"
nginx -p "$top/" -c host/nginx.conf
for i in $(seq 60); do
  curl -sf -o /dev/null http://127.0.0.1:8080/Reserve.aspx && break
  sleep 2
done
echo "The page: http://127.0.0.1:8080/Reserve.aspx"
