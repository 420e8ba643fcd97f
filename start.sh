#!/usr/bin/env bash
# Starts the example site on 127.0.0.1: MariaDB (DB_PORT, 3307), the Mono FastCGI server
# (FCGI_PORT, 9001) and nginx (HTTP_PORT, 8080), then prints its address. `./start.sh stop` stops them.
set -euo pipefail
cd "$(dirname "$0")"
R=$PWD/.site; RUN=$R/run
HTTP_PORT=${HTTP_PORT:-8080}; DB_PORT=${DB_PORT:-3307}; FCGI_PORT=${FCGI_PORT:-9001}
stop() {
  [ ! -f "$RUN/nginx.pid" ] || kill "$(cat "$RUN/nginx.pid")" 2>/dev/null || true
  [ ! -f "$RUN/fcgi.pid" ] || kill "$(cat "$RUN/fcgi.pid")" 2>/dev/null || true
  [ ! -f "$RUN/db.pid" ] || kill "$(cat "$RUN/db.pid")" 2>/dev/null || true
  sleep 1
}
if [ "${1:-}" = stop ]; then stop; exit 0; fi
[ -d "$R/www/bin" ] || ./build.sh
mkdir -p "$RUN" "$R/log"
stop
if [ ! -d "$R/db/mysql" ]; then
  mariadb-install-db --datadir="$R/db" --user="$(whoami)" --auth-root-authentication-method=socket >"$R/log/db-install.log" 2>&1
fi
mariadbd --datadir="$R/db" --port="$DB_PORT" --bind-address=127.0.0.1 --socket="$RUN/db.sock" \
  --pid-file="$RUN/db.pid" --user="$(whoami)" --log-error="$R/log/db.err" &
for i in $(seq 60); do mariadb-admin --socket="$RUN/db.sock" ping >/dev/null 2>&1 && break; sleep 0.5; done
mariadb --socket="$RUN/db.sock" -e "CREATE DATABASE IF NOT EXISTS dnn; CREATE USER IF NOT EXISTS 'dnn'@'127.0.0.1' IDENTIFIED BY 'dnn'; GRANT ALL ON dnn.* TO 'dnn'@'127.0.0.1';"
MONO_IOMAP=all nohup fastcgi-mono-server4 /applications=/:"$R/www/" /socket=tcp:127.0.0.1:"$FCGI_PORT" \
  /logfile="$R/log/fcgi.log" /printlog=false >"$R/log/fcgi.out" 2>&1 &
echo $! > "$RUN/fcgi.pid"
cat > "$RUN/nginx.conf" <<NGINX
pid $RUN/nginx.pid;
error_log $R/log/nginx.err;
events { worker_connections 256; }
http {
  access_log off;
  client_max_body_size 20m;
  client_body_temp_path $RUN/body; fastcgi_temp_path $RUN/fcgi-tmp; proxy_temp_path $RUN/proxy;
  uwsgi_temp_path $RUN/uwsgi; scgi_temp_path $RUN/scgi;
  server {
    listen 127.0.0.1:$HTTP_PORT;
    root $R/www;
    location / {
      index Default.aspx;
      fastcgi_index Default.aspx;
      fastcgi_pass 127.0.0.1:$FCGI_PORT;
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
    }
  }
}
NGINX
nginx -c "$RUN/nginx.conf" -p "$RUN" -g "user $(whoami);"
# the first page view installs the module on an empty database
for i in $(seq 120); do [ "$(curl -s -o /dev/null -w '%{http_code}' "http://127.0.0.1:$HTTP_PORT/Default.aspx?tabid=1")" = 200 ] && break; sleep 1; done
echo "http://127.0.0.1:$HTTP_PORT/Default.aspx?tabid=1"
