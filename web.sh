#!/usr/bin/env bash
# Starts the web program: PostgreSQL, the fastcgi server with the application at "/", and nginx
# in front of it, all on 127.0.0.1. "./web.sh stop" stops the fastcgi server and nginx.
set -euo pipefail
top=$(cd "$(dirname "$0")" && pwd)
run="$top/.run"; mkdir -p "$run"
port=${WEB_PORT:-8080}; fcgi=${FCGI_PORT:-9000}
stop() {
  [ -f "$run/nginx.pid" ] && nginx -p "$run" -c "$run/nginx.conf" -s stop 2>/dev/null || true
  [ -f "$run/fastcgi.pid" ] && kill "$(cat "$run/fastcgi.pid")" 2>/dev/null || true
  rm -f "$run/fastcgi.pid"; sleep 1
}
stop
[ "${1:-}" = "stop" ] && exit 0
"$top/db/setup.sh"
dotnet build "$top/src/App.vbproj" -nologo -v q >/dev/null
export MONO_IOMAP=all
nohup fastcgi-mono-server4 /applications=/:"$top/src/Web" /socket=tcp:127.0.0.1:$fcgi \
  /logfile="$run/fastcgi.log" /loglevels=Standard >"$run/fastcgi.out" 2>&1 &
echo $! >"$run/fastcgi.pid"
cat >"$run/nginx.conf" <<CONF
worker_processes 1;
pid $run/nginx.pid;
error_log $run/nginx-error.log;
events { worker_connections 64; }
http {
  access_log $run/nginx-access.log;
  client_body_temp_path $run; fastcgi_temp_path $run; proxy_temp_path $run;
  include /etc/nginx/mime.types;
  server {
    listen 127.0.0.1:$port;
    root $top/src/Web;
    location = / { return 302 /UI_login.aspx; }
    location / {
      fastcgi_pass 127.0.0.1:$fcgi;
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
    }
  }
}
CONF
nginx -p "$run" -c "$run/nginx.conf"
for i in $(seq 1 60); do
  curl -sf -o /dev/null "http://127.0.0.1:$port/Includes/TTErrPage.aspx" && break; sleep 1
done
curl -sf -o /dev/null "http://127.0.0.1:$port/Includes/TTErrPage.aspx" || { echo "the web program did not start; see $run/fastcgi.log" >&2; exit 1; }
echo "web program: http://127.0.0.1:$port/UI_login.aspx"
