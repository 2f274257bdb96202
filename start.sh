#!/usr/bin/env bash
# Starts the module: its own MariaDB (created from db/schema.sql on first run), the build, and the
# host (fastcgi-mono-server4 behind nginx) on 127.0.0.1:$WEB_PORT (default 8080); all three run
# in the background. "./start.sh stop" stops them. DATA_DIR chooses the database folder.
set -euo pipefail
cd "$(dirname "$0")"
ROOT=$PWD RUN=$PWD/db/run DATA=${DATA_DIR:-$PWD/db/data} WEB_PORT=${WEB_PORT:-8080}
SQL="mariadb --defaults-file=$ROOT/db/mariadb.cnf --socket=$RUN/db.sock -uroot"

stop() {
  for p in nginx fastcgi db; do
    [ -f "$RUN/$p.pid" ] && kill "$(cat "$RUN/$p.pid")" 2>/dev/null || true
    rm -f "$RUN/$p.pid"
  done
  sleep 1
}
[ "${1:-}" = stop ] && { stop; exit 0; }

mkdir -p "$RUN"
if [ ! -d "$DATA/mysql" ]; then
  mariadb-install-db --defaults-file=db/mariadb.cnf --auth-root-authentication-method=normal --datadir="$DATA" >"$RUN/db-install.log"
  NEW=1
fi
mariadbd --defaults-file=db/mariadb.cnf --datadir="$DATA" --socket="$RUN/db.sock" --pid-file="$RUN/db.pid" >"$RUN/db.log" 2>&1 &
for _ in $(seq 60); do $SQL -e "SELECT 1" >/dev/null 2>&1 && break; sleep 0.5; done
if [ -n "${NEW:-}" ]; then $SQL -e "CREATE DATABASE ipdb"; $SQL ipdb <db/schema.sql; fi

dotnet build src/App.vbproj -nologo -v q >"$RUN/build.log" || { cat "$RUN/build.log"; exit 1; }

fastcgi-mono-server4 /applications=/:"$ROOT/src/" /socket=tcp:127.0.0.1:9081 >"$RUN/fastcgi.log" 2>&1 &
echo $! >"$RUN/fastcgi.pid"
sed "s/127.0.0.1:8080/127.0.0.1:$WEB_PORT/" host/nginx.conf >"$RUN/nginx.conf"
nginx -p "$ROOT" -c "$RUN/nginx.conf"
for _ in $(seq 60); do curl -sf -o /dev/null "http://127.0.0.1:$WEB_PORT/SignIn.axd" && break; sleep 1; done
echo "Ready: http://127.0.0.1:$WEB_PORT/IP/IPAjaxRequest.aspx (sign in first: /SignIn.axd?UserCode=..&HoCode=..)"
