#!/usr/bin/env bash
# Builds the page and the sign-in stand-in, starts MariaDB in Oracle mode with the schema,
# fastcgi-mono-server4 and nginx on 127.0.0.1, and prints the address.
#   ./run.sh         start (and leave running)
#   ./run.sh test    start, run the tests, stop
#   ./run.sh stop    stop
set -euo pipefail
ROOT=$(cd "$(dirname "$0")" && pwd)
RUN=$ROOT/.run
WEB_PORT=8080
FCGI_PORT=9000
DB_PORT=3407
export MONO_IOMAP=all

stop() {
  for p in nginx fastcgi mariadb; do
    if [ -f "$RUN/$p.pid" ]; then kill "$(cat "$RUN/$p.pid")" 2>/dev/null || true; rm -f "$RUN/$p.pid"; fi
  done
  sleep 1
}

start() {
  stop
  dotnet build "$ROOT/src/App.vbproj" -nologo -v q
  dotnet build "$ROOT/stubs/SignIn/SignIn.vbproj" -nologo -v q
  rm -rf "$RUN/db"; mkdir -p "$RUN/db" "$RUN/nginx"

  mariadb-install-db --no-defaults --datadir="$RUN/db" --user=root >"$RUN/mariadb-install.log" 2>&1
  mariadbd --no-defaults --datadir="$RUN/db" --user=root --bind-address=127.0.0.1 --port=$DB_PORT \
    --socket="$RUN/mariadb.sock" --pid-file="$RUN/mariadb.pid" --skip-name-resolve --sql-mode=ORACLE,NO_BACKSLASH_ESCAPES \
    --log-error="$RUN/mariadb.log" &
  for _ in $(seq 60); do [ -S "$RUN/mariadb.sock" ] && break; sleep 0.5; done
  mariadb --no-defaults -S "$RUN/mariadb.sock" -u root \
    -e "CREATE DATABASE cas; CREATE USER cas@'%' IDENTIFIED BY 'cas'; GRANT ALL ON cas.* TO cas@'%';"
  mariadb --no-defaults -S "$RUN/mariadb.sock" -u root cas < "$ROOT/src/App_Data/schema.sql"

  nohup fastcgi-mono-server4 --applications=/:"$ROOT/src/" --socket=tcp:127.0.0.1:$FCGI_PORT \
    >"$RUN/fastcgi.log" 2>&1 &
  echo $! > "$RUN/fastcgi.pid"

  cat > "$RUN/nginx.conf" <<CONF
worker_processes 1;
pid $RUN/nginx.pid;
error_log $RUN/nginx-error.log;
events {}
http {
  access_log off;
  server {
    listen 127.0.0.1:$WEB_PORT;
    root $ROOT/src;
    location / {
      fastcgi_pass 127.0.0.1:$FCGI_PORT;
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
    }
  }
}
CONF
  nginx -p "$RUN/nginx" -c "$RUN/nginx.conf"
  for _ in $(seq 60); do curl -sf -o /dev/null "http://127.0.0.1:$WEB_PORT/SignIn.aspx" && break; sleep 1; done
  echo "Serving http://127.0.0.1:$WEB_PORT/Insurance/InsAjaxRequest.aspx"
}

case "${1:-start}" in
  start) start ;;
  stop) stop ;;
  test)
    start
    trap stop EXIT
    dotnet test "$ROOT/tests/InsAjaxRequest.Tests/InsAjaxRequest.Tests.vbproj" -nologo
    ;;
esac
