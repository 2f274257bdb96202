#!/usr/bin/env bash
# Builds the module and passes its tests: a fresh database (db/test-data) with tests/data.sql, the
# host on 127.0.0.1:${WEB_PORT:-8080}, then the xunit tests over HTTP; stops what it started.
set -euo pipefail
cd "$(dirname "$0")"
if [ -f db/run/db.pid ] && kill -0 "$(cat db/run/db.pid)" 2>/dev/null; then
  echo "The module is running: stop it first (./start.sh stop)." >&2; exit 1
fi
rm -rf db/test-data
trap './start.sh stop' EXIT
DATA_DIR=$PWD/db/test-data ./start.sh
mariadb --defaults-file=db/mariadb.cnf --socket=db/run/db.sock -uroot ipdb <tests/data.sql
dotnet test tests/Tests.vbproj
