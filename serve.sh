#!/usr/bin/env bash
# Serves an ASP.NET site folder on 127.0.0.1 with nginx in front of fastcgi-mono-server4.
#   bash serve.sh start SITE_DIR PORT   starts it and returns once the site answers
#   bash serve.sh stop PORT             stops what "start" started on that port
# Config, process ids and logs live in .run/PORT/; the FastCGI server listens on PORT+1000.
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all

stop() {
  local run=$PWD/.run/$1 pid
  for f in nginx.pid fastcgi.pid; do
    [ -f "$run/$f" ] || continue
    pid=$(cat "$run/$f")
    kill "$pid" 2>/dev/null || true
    for _ in $(seq 50); do kill -0 "$pid" 2>/dev/null || break; sleep 0.2; done
    kill -9 "$pid" 2>/dev/null || true
    rm -f "$run/$f"
  done
}

case "${1:-}" in
  start)
    [ -d "${2:-}" ] && [ -n "${3:-}" ] || { echo "usage: bash serve.sh start SITE_DIR PORT" >&2; exit 2; }
    site=$(cd "$2" && pwd); port=$3; run=$PWD/.run/$port
    stop "$port"
    mkdir -p "$run/tmp"
    cat > "$run/nginx.conf" <<EOF
$([ "$(id -u)" = 0 ] && echo "user root;")
worker_processes 1;
pid $run/nginx.pid;
error_log $run/error.log;
events { worker_connections 64; }
http {
  access_log $run/access.log;
  client_body_temp_path $run/tmp/body;
  proxy_temp_path $run/tmp/proxy;
  fastcgi_temp_path $run/tmp/fastcgi;
  uwsgi_temp_path $run/tmp/uwsgi;
  scgi_temp_path $run/tmp/scgi;
  client_max_body_size 20m;
  charset utf-8;
  server {
    listen 127.0.0.1:$port;
    root $site;
    location / {
      fastcgi_pass 127.0.0.1:$((port + 1000));
      include /etc/nginx/fastcgi_params;
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_param PATH_INFO "";
      fastcgi_read_timeout 300;
    }
  }
}
EOF
    setsid fastcgi-mono-server4 /applications=/:"$site"/ /socket=tcp:127.0.0.1:$((port + 1000)) \
      /logfile="$run/fastcgi.log" /loglevels=Standard </dev/null >"$run/fastcgi.out" 2>&1 &
    echo $! > "$run/fastcgi.pid"
    nginx -p "$run" -c "$run/nginx.conf" -e "$run/error.log"
    for _ in $(seq 240); do
      code=$(curl -s -o /dev/null -w '%{http_code}' --max-time 120 "http://127.0.0.1:$port/" || true)
      case "$code" in 000|502|504) kill -0 "$(cat "$run/fastcgi.pid")" 2>/dev/null || break; sleep 0.5;; *) exit 0;; esac
    done
    echo "serve.sh: the site on port $port does not answer; see $run/" >&2
    stop "$port"; exit 1;;
  stop)
    [ -n "${2:-}" ] || { echo "usage: bash serve.sh stop PORT" >&2; exit 2; }
    stop "$2";;
  *)
    echo "usage: bash serve.sh start SITE_DIR PORT | stop PORT" >&2; exit 2;;
esac
