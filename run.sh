#!/usr/bin/env bash
# Serves the site: fastcgi-mono-server4 (Mono's ASP.NET) behind nginx on 127.0.0.1:$PORT.
#   bash run.sh            builds if needed, makes web/App_Data/samm.db from db/*.sql, serves web/
# Env: PORT (8080), SITE (site root, default ./web; the tests point it at a copy),
#      VERBOSE=1 (fastcgi-mono-server4 logs to the console). Ctrl-C stops both servers.
# nginx and its config, pid and temp files live in a temp dir; its errors go to stderr.
set -euo pipefail
raiz=$(cd "$(dirname "$0")" && pwd)
SITE=$(cd "${SITE:-$raiz/web}" && pwd)
PORT=${PORT:-8080}
if [ ! -f "$SITE/bin/samm_componentes.dll" ]; then
  (cd "$raiz" && dotnet build src/sammcomponentes.vbproj)
fi
mkdir -p "$SITE/App_Data/correo"
db="$SITE/App_Data/samm.db"
if [ ! -f "$db" ]; then
  rm -f "$db.new"
  for f in "$raiz"/db/*.sql; do sqlite3 -bail "$db.new" < "$f"; done
  mv "$db.new" "$db"
fi

tmp=$(mktemp -d)
trap 'kill $(jobs -p) 2>/dev/null; wait; rm -rf "$tmp"' EXIT
trap 'exit 130' INT TERM
usuario=""; [ "$(id -u)" = 0 ] && usuario="user root;"
cat > "$tmp/nginx.conf" <<EOF
$usuario
daemon off;
worker_processes 1;
pid $tmp/nginx.pid;
error_log stderr;
events { worker_connections 64; }
http {
  access_log off;
  client_body_temp_path $tmp/body; fastcgi_temp_path $tmp/fastcgi; proxy_temp_path $tmp/proxy;
  uwsgi_temp_path $tmp/uwsgi; scgi_temp_path $tmp/scgi;
  client_max_body_size 20m;
  server {
    listen 127.0.0.1:$PORT;
    root $SITE;
    location / {
      fastcgi_pass unix:$tmp/fcgi.sock;
      fastcgi_index Default.aspx;
      fastcgi_read_timeout 300s;
      fastcgi_param QUERY_STRING \$query_string;
      fastcgi_param REQUEST_METHOD \$request_method;
      fastcgi_param CONTENT_TYPE \$content_type;
      fastcgi_param CONTENT_LENGTH \$content_length;
      fastcgi_param SCRIPT_NAME \$fastcgi_script_name;
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_param PATH_INFO "";
      fastcgi_param REQUEST_URI \$request_uri;
      fastcgi_param DOCUMENT_URI \$document_uri;
      fastcgi_param DOCUMENT_ROOT \$document_root;
      fastcgi_param SERVER_PROTOCOL \$server_protocol;
      fastcgi_param GATEWAY_INTERFACE CGI/1.1;
      fastcgi_param SERVER_SOFTWARE nginx;
      fastcgi_param REMOTE_ADDR \$remote_addr;
      fastcgi_param REMOTE_PORT \$remote_port;
      fastcgi_param SERVER_ADDR \$server_addr;
      fastcgi_param SERVER_PORT \$server_port;
      fastcgi_param SERVER_NAME \$server_name;
      fastcgi_param HTTP_HOST \$http_host;
    }
  }
}
EOF

export MONO_IOMAP=all   # lets paths with backslashes work; file names stay case-sensitive
fastcgi-mono-server4 --applications="/:$SITE" --socket=unix --filename="$tmp/fcgi.sock" \
  ${VERBOSE:+--verbose --printlog} &
for _ in $(seq 100); do [ -S "$tmp/fcgi.sock" ] && break; sleep 0.1; done
nginx -c "$tmp/nginx.conf" -p "$tmp" &
echo "Site: http://127.0.0.1:$PORT/forms/ter/ter_tercero.aspx?id=1  (first request compiles pages: slow)"
wait -n
