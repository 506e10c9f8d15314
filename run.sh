#!/usr/bin/env bash
# ./run.sh test: builds and runs the tests. ./run.sh start: builds and serves the page.
# Either installs what is missing, starts PostgreSQL and loads src/App_Data/schema.sql first.
set -euo pipefail
cd "$(dirname "$0")"
if ! dpkg -s mono-devel mono-fastcgi-server4 nginx-light postgresql >/dev/null 2>&1; then
    apt-get update -qq
    DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-devel mono-fastcgi-server4 nginx-light postgresql
fi
service postgresql start
until pg_isready -q -h localhost; do sleep 1; done
as_postgres() { su postgres -c "psql -qtAc \"$1\""; }
[ "$(as_postgres "SELECT 1 FROM pg_roles WHERE rolname = 'fennoren'")" = 1 ] || as_postgres "CREATE ROLE fennoren LOGIN PASSWORD 'fennoren'"
[ "$(as_postgres "SELECT 1 FROM pg_database WHERE datname = 'fennoren'")" = 1 ] || as_postgres "CREATE DATABASE fennoren OWNER fennoren"
PGPASSWORD=fennoren PGOPTIONS='-c client_min_messages=warning' psql -q -h localhost -U fennoren -d fennoren -v ON_ERROR_STOP=1 -f src/App_Data/schema.sql

case "${1:-}" in
test)
    dotnet build tests -nologo -v q
    mono "$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
        tests/bin/Debug/net48/FennorenTITransaction.Tests.dll ;;
start)
    dotnet build src -nologo -v q
    for f in /tmp/fennoren-fastcgi.pid /tmp/fennoren-nginx.pid; do [ -f $f ] && kill "$(cat $f)" 2>/dev/null || true; done
    sleep 1
    nohup fastcgi-mono-server4 /applications=/:"$PWD/src" /socket=tcp:127.0.0.1:9000 >/tmp/fennoren-fastcgi.log 2>&1 &
    echo $! >/tmp/fennoren-fastcgi.pid
    nginx -p "$PWD" -c conf/nginx.conf
    echo "http://127.0.0.1:8080/showti4miticrsietc.aspx" ;;
*)
    echo "usage: ./run.sh test|start" >&2; exit 2 ;;
esac
