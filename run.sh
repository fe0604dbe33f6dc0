#!/usr/bin/env bash
# Sets up and serves the reason-text page on this machine.
#   bash run.sh test   fresh test database, build, serve on port 8081, run the tests, stop.
#   bash run.sh start  kept database, build, serve on http://127.0.0.1:8080/ until stopped.
set -euo pipefail
mode=${1:-}
case "$mode" in
  test) db=reasontext_test port=8081 fcgi=9001 ;;
  start) db=reasontext port=8080 fcgi=9000 ;;
  *) echo "usage: bash run.sh test|start" >&2; exit 2 ;;
esac
here=$(cd "$(dirname "$0")" && pwd)

packages="mono-devel mono-fastcgi-server4 libmono-system-web-extensions4.0-cil nginx-light mariadb-server odbc-mariadb unixodbc curl"
if ! dpkg -s $packages >/dev/null 2>&1; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $packages >/dev/null
fi

run=$(mktemp -d)
pids=()
started_db=
cleanup() {
  for pid in "${pids[@]}"; do kill "$pid" 2>/dev/null || true; done
  if [ -n "$started_db" ]; then mysqladmin shutdown || true; fi
  rm -rf "$run"
}
trap cleanup EXIT
trap 'exit 130' INT TERM

if ! mysqladmin ping >/dev/null 2>&1; then
  mysqld_safe --user=mysql >"$run/mysqld.log" 2>&1 &
  started_db=1
  for _ in $(seq 60); do mysqladmin ping >/dev/null 2>&1 && break; sleep 1; done
fi
sql() { mysql --default-character-set=utf8mb4 "$@"; }
sql -e "CREATE USER IF NOT EXISTS 'reasontext'@'localhost' IDENTIFIED BY 'reasontext';
        GRANT ALL ON $db.* TO 'reasontext'@'localhost';"
if [ "$mode" = test ]; then sql -e "DROP DATABASE IF EXISTS $db"; fi
if ! sql -e "USE $db" 2>/dev/null; then
  sql -e "CREATE DATABASE $db CHARACTER SET utf8mb4"
  sql "$db" <"$here/db/schema.sql"
  if [ "$mode" = test ]; then sql "$db" <"$here/tests/data.sql"; fi
fi

dotnet build "$here/src/App.vbproj" -nologo -v quiet
web=$here/src
if [ "$mode" = test ]; then
  cp -r "$here/src" "$run/web"
  sed -i "s/Database=reasontext;/Database=$db;/" "$run/web/Web.config"
  web=$run/web
fi

fastcgi-mono-server4 /applications=/:"$web"/ /socket=tcp:127.0.0.1:$fcgi >"$run/fastcgi.log" 2>&1 &
pids+=($!)
cat >"$run/nginx.conf" <<CONF
daemon off;
user root;
pid $run/nginx.pid;
error_log $run/nginx.log;
events {}
http {
  include /etc/nginx/mime.types;
  access_log off;
  client_body_temp_path $run; fastcgi_temp_path $run; proxy_temp_path $run; uwsgi_temp_path $run; scgi_temp_path $run;
  server {
    listen 127.0.0.1:$port;
    root $web;
    location /images/ { }
    location / {
      fastcgi_pass 127.0.0.1:$fcgi;
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
    }
  }
}
CONF
nginx -c "$run/nginx.conf" &
pids+=($!)
url=http://127.0.0.1:$port/Reasontext_ReasonText.aspx
for _ in $(seq 60); do curl -sf -o /dev/null "$url" && break; sleep 1; done

if [ "$mode" = test ]; then
  PAGE_URL=$url dotnet test "$here/tests/PageTests.vbproj" -nologo
else
  echo "Serving $url (Ctrl-C stops)"
  wait
fi
