#!/bin/bash
# ./run.sh start [file.sql ...]  MariaDB on 127.0.0.1:3306 with a new database "inventory" made from db/schema.sql
#                                (then the files given), a build of src/, and the page on http://127.0.0.1:8080/
# ./run.sh stop                  ends the servers that start began, by the ids kept in .run/
# ./run.sh test                  start with tests/data.sql, dotnet test, stop; fails when a test fails
set -e
cd "$(dirname "$0")"
R=$PWD/.run

start() {
  rm -rf "$R" && mkdir -p "$R"
  mariadb-install-db --user=root --datadir="$R/db" --auth-root-authentication-method=normal > "$R/mariadb.log" 2>&1
  mariadbd --user=root --datadir="$R/db" --bind-address=127.0.0.1 --port=3306 --socket="$R/db.sock" >> "$R/mariadb.log" 2>&1 &
  echo $! > "$R/mariadb.pid"
  for i in $(seq 60); do mariadb -S "$R/db.sock" -e 'create database inventory' 2> /dev/null && break; sleep 1; done
  cat db/schema.sql "$@" | mariadb -S "$R/db.sock" inventory
  dotnet build src/App.vbproj > "$R/build.log" || { cat "$R/build.log"; return 1; }
  PATH=$PWD/stubs:$PATH fastcgi-mono-server4 /applications=/:$PWD/src /socket=tcp:127.0.0.1:9000 > "$R/mono.log" 2>&1 &
  echo $! > "$R/mono.pid"
  nginx -p "$PWD/" -c nginx.conf &
  for i in $(seq 120); do curl -sf -o /dev/null http://127.0.0.1:8080/SearchVendors.aspx && return 0; sleep 1; done
  echo "the page did not answer; see .run/*.log" >&2; return 1
}

stop() {
  for p in nginx mono mariadb; do [ -f "$R/$p.pid" ] && kill "$(cat "$R/$p.pid")" || true; done
}

case "$1" in
  start) shift; start "$@" ;;
  stop) stop ;;
  test) trap stop EXIT; start tests/data.sql; dotnet test tests ;;
  *) echo "usage: $0 start [file.sql ...] | stop | test" >&2; exit 2 ;;
esac
