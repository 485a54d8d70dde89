#!/bin/bash
# Builds the site and runs it in the foreground on 127.0.0.1:
#   SQL stand-in (stubs/SqlServer) on SQL_PORT, Mono's FastCGI server on FCGI_PORT,
#   nginx on WEB_PORT. Ctrl-C / TERM / exit stops all three.
# Env: WEB_PORT (8080), FCGI_PORT (WEB_PORT+1000), SQL_PORT (1433),
#      DB_FILE (src/App_Data/app.db), SEED_FILE (src/App_Data/seed.sql),
#      RUN_DIR (/tmp/app-run-$WEB_PORT: nginx conf, pids and logs), NO_SQL=1 skips the stand-in.
set -eu
ROOT=$(cd "$(dirname "$0")" && pwd)
SRC=$ROOT/src
WEB_PORT=${WEB_PORT:-8080}
FCGI_PORT=${FCGI_PORT:-$((WEB_PORT + 1000))}
SQL_PORT=${SQL_PORT:-1433}
DB_FILE=${DB_FILE:-$SRC/App_Data/app.db}
SEED_FILE=${SEED_FILE:-$SRC/App_Data/seed.sql}
RUN_DIR=${RUN_DIR:-/tmp/app-run-$WEB_PORT}
export SQL_PORT MONO_IOMAP=all

dotnet build "$SRC/App.vbproj" -c Release -nologo -v q
if [ "${NO_SQL:-}" != 1 ]; then
  SQL_PROJ=$ROOT/stubs/SqlServer/SqlServer.vbproj
  dotnet build "$SQL_PROJ" -c Release -nologo -v q
  SQL_DLL=$(dotnet msbuild "$SQL_PROJ" -nologo -p:Configuration=Release -getProperty:TargetPath)
fi

rm -rf "$RUN_DIR"
mkdir -p "$RUN_DIR/tmp"
PIDS=
stop() {
  trap - EXIT INT TERM
  for p in $PIDS; do pkill -TERM -P "$p" 2>/dev/null || true; kill -TERM "$p" 2>/dev/null || true; done
  wait 2>/dev/null || true
}
trap stop EXIT
trap 'exit 130' INT
trap 'exit 143' TERM

wait_for() { # wait_for SECONDS COMMAND...: polls until COMMAND succeeds
  local n=$(($1 * 5)); shift
  until "$@"; do
    n=$((n - 1)); [ "$n" -gt 0 ] || { echo "start.sh: timed out: $*" >&2; return 1; }
    sleep 0.2
  done
}

if [ "${NO_SQL:-}" != 1 ]; then
  mkdir -p "$(dirname "$DB_FILE")"
  SQL_FILES=("$SRC/App_Data/schema.sql")
  [ -f "$SEED_FILE" ] && SQL_FILES+=("$SEED_FILE")
  dotnet "$SQL_DLL" "$SQL_PORT" "$DB_FILE" "${SQL_FILES[@]}" >"$RUN_DIR/sql.log" 2>&1 &
  PIDS="$PIDS $!"
  wait_for 60 grep -q "listening on" "$RUN_DIR/sql.log" || { cat "$RUN_DIR/sql.log" >&2; exit 1; }
fi

PATH="$ROOT/stubs:$PATH" fastcgi-mono-server4 /applications=/:"$SRC" \
  /socket=tcp:127.0.0.1:"$FCGI_PORT" /loglevels=Standard /printlog >"$RUN_DIR/mono.log" 2>&1 &
PIDS="$PIDS $!"

USER_LINE=; [ "$(id -u)" = 0 ] && USER_LINE="user root root;"
cat >"$RUN_DIR/nginx.conf" <<CONF
$USER_LINE
daemon off;
master_process on;
worker_processes 1;
pid $RUN_DIR/nginx.pid;
error_log $RUN_DIR/nginx-error.log;
events { worker_connections 256; }
http {
  access_log $RUN_DIR/nginx-access.log;
  client_body_temp_path $RUN_DIR/tmp/body;
  proxy_temp_path $RUN_DIR/tmp/proxy;
  fastcgi_temp_path $RUN_DIR/tmp/fastcgi;
  uwsgi_temp_path $RUN_DIR/tmp/uwsgi;
  scgi_temp_path $RUN_DIR/tmp/scgi;
  include /etc/nginx/mime.types;
  client_max_body_size 50m;
  server {
    listen 127.0.0.1:$WEB_PORT;
    root "$SRC";
    location ~ ^/(bin|obj|App_Data)/|\.res\$ { return 403; }
    location ~* \.(gif|jpe?g|png|ico|css|js|htm|html)\$ { try_files \$uri =404; }
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_pass 127.0.0.1:$FCGI_PORT;
    }
  }
}
CONF
nginx -c "$RUN_DIR/nginx.conf" -e "$RUN_DIR/nginx-error.log" &
PIDS="$PIDS $!"

# nginx writes its pid file only once it holds the port, so another server's answer does not count
up() { [ -s "$RUN_DIR/nginx.pid" ] || return 1; code=$(curl -s -o /dev/null -w '%{http_code}' "http://127.0.0.1:$WEB_PORT/__ready"); [ "$code" != 000 ] && [ "$code" != 502 ]; }
wait_for 120 up || { cat "$RUN_DIR/mono.log" "$RUN_DIR/nginx-error.log" >&2; exit 1; }
echo "site ready on http://127.0.0.1:$WEB_PORT/ (logs in $RUN_DIR)"
wait -n || true
echo "start.sh: a server stopped; see $RUN_DIR" >&2
exit 1
