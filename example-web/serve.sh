#!/usr/bin/env bash
# Serves the web example: builds it (its code-behind into example-web/bin), starts Mono's FastCGI
# server and nginx in front of it, both on 127.0.0.1, and prints the page's address.
#
#   bash example-web/serve.sh          start (again: the earlier servers are stopped first)
#   bash example-web/serve.sh stop     stop the servers
#
# Installs nginx and mono-fastcgi-server4 (apt) when missing. The port is WEB_PORT (8089), or the
# next free one; the FastCGI server takes the first free port from WEB_PORT + 1000. Logs and pid
# files are in /tmp/strataframe-web.
set -euo pipefail
cd "$(dirname "$0")/.."
site="$PWD/example-web"
run=/tmp/strataframe-web
mkdir -p "$run"

stop() {
  for name in nginx fastcgi; do
    if [ -f "$run/$name.pid" ]; then
      pid=$(cat "$run/$name.pid")
      kill "$pid" 2>/dev/null || true
      for _ in $(seq 1 20); do kill -0 "$pid" 2>/dev/null || break; sleep 0.25; done
      rm -f "$run/$name.pid"
    fi
  done
}

free_port() {
  local port=$1
  while (echo > "/dev/tcp/127.0.0.1/$port") 2>/dev/null; do port=$((port + 1)); done
  echo "$port"
}

stop
[ "${1:-}" = "stop" ] && { echo "stopped"; exit 0; }

need=""
command -v nginx >/dev/null 2>&1 || [ -x /usr/sbin/nginx ] || need="$need nginx"
command -v fastcgi-mono-server4 >/dev/null 2>&1 || need="$need mono-fastcgi-server4"
if [ -n "$need" ]; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $need >/dev/null
fi

dotnet build example-web/ExampleWeb.vbproj -nologo -v q >"$run/build.log" 2>&1 || { cat "$run/build.log"; exit 1; }

port=$(free_port "${WEB_PORT:-8089}")
fcgi=$(free_port $((port + 1000)))

# Mono's FastCGI server runs the ASP.NET application "/" from example-web/.
cd "$site"
MONO_IOMAP=all nohup fastcgi-mono-server4 --applications="/:$site" \
    --socket="tcp:127.0.0.1:$fcgi" --printlog --loglevels=Standard \
    >"$run/fastcgi.log" 2>&1 < /dev/null &
echo $! > "$run/fastcgi.pid"
cd - >/dev/null
for _ in $(seq 1 60); do (echo > "/dev/tcp/127.0.0.1/$fcgi") 2>/dev/null && break; sleep 0.5; done

mkdir -p "$run/temp"
cat > "$run/nginx.conf" <<EOF
worker_processes 1;
pid $run/nginx.pid;
error_log $run/nginx-error.log;
events { worker_connections 64; }
http {
    include /etc/nginx/mime.types;
    access_log $run/nginx-access.log;
    client_body_buffer_size 1m;
    client_body_temp_path $run/temp/body;
    fastcgi_temp_path $run/temp/fastcgi;
    proxy_temp_path $run/temp/proxy;
    uwsgi_temp_path $run/temp/uwsgi;
    scgi_temp_path $run/temp/scgi;
    server {
        listen 127.0.0.1:$port;
        root $site;
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_index Default.aspx;
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_param PATH_INFO "";
            fastcgi_pass 127.0.0.1:$fcgi;
        }
    }
}
EOF
nginx -c "$run/nginx.conf" -p "$run"

# The first request compiles the page; wait until it answers.
url="http://127.0.0.1:$port/Default.aspx"
for _ in $(seq 1 90); do
  code=$(curl -s -o /dev/null -w '%{http_code}' "$url" || true)
  [ "$code" = "200" ] && break
  sleep 1
done
if [ "$code" != "200" ]; then
  echo "The page did not answer (HTTP $code); see $run/fastcgi.log and $run/nginx-error.log." >&2
  exit 1
fi
echo "StrataFrame web example: $url"
