#!/bin/bash
# Builds the site, then starts PostgreSQL (creating the role, database and schema when missing),
# fastcgi-mono-server4 and nginx: http://127.0.0.1:8080/admin/exportpasswords/default.aspx
set -e
cd "$(dirname "$0")"
dotnet build src/App.vbproj -nologo -v q
service postgresql start
psql_admin() { su postgres -c "psql -tAq -c \"$1\""; }
[ "$(psql_admin "SELECT 1 FROM pg_roles WHERE rolname = 'exportpasswords'")" = 1 ] || psql_admin "CREATE ROLE exportpasswords LOGIN PASSWORD 'exportpasswords'"
[ "$(psql_admin "SELECT 1 FROM pg_database WHERE datname = 'exportpasswords'")" = 1 ] || psql_admin "CREATE DATABASE exportpasswords OWNER exportpasswords"
PGPASSWORD=exportpasswords PGOPTIONS=--client-min-messages=warning psql -h 127.0.0.1 -U exportpasswords -q -f db/schema.sql exportpasswords
mkdir -p /tmp/exportpasswords-mail
nginx -p "$PWD" -c nginx.conf -s stop 2>/dev/null || true
pkill -f fastcgi-mono-server4 && while (exec 3<>/dev/tcp/127.0.0.1/9000) 2>/dev/null; do sleep 0.5; done
MONO_IOMAP=all nohup fastcgi-mono-server4 /applications=/:"$PWD/web" /socket=tcp:127.0.0.1:9000 > /tmp/exportpasswords-fastcgi.log 2>&1 &
nginx -p "$PWD" -c nginx.conf
for i in $(seq 60); do
    [ "$(curl -s -o /dev/null -w '%{http_code}' http://127.0.0.1:8080/admin/exportpasswords/default.aspx)" = 401 ] && echo "Started: http://127.0.0.1:8080/admin/exportpasswords/default.aspx" && exit 0
    sleep 1
done
echo "The site did not start; see /tmp/exportpasswords-fastcgi.log" >&2
exit 1
