#!/usr/bin/env bash
# Installs what the site needs, loads the schema, builds the site and serves it on http://127.0.0.1:8080/.
#   bash start.sh        serves until stopped (Ctrl-C)
#   bash start.sh test   runs the tests against the served site, then stops what it started
set -euo pipefail
cd "$(dirname "$0")"
root=$PWD

missing=""
for package in mono-complete mono-fastcgi-server4 nginx-light postgresql; do
    dpkg -s "$package" >/dev/null 2>&1 || missing="$missing $package"
done
if [ -n "$missing" ]; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y $missing
fi

started=""
stop() {
    [ -n "${fastcgi:-}" ] && kill "$fastcgi" 2>/dev/null || true
    nginx -c "$root/nginx.conf" -p "$root/" -s stop 2>/dev/null || true
    [ -z "$started" ] || service postgresql stop
}
trap stop EXIT

if ! pg_lsclusters -h | grep -q online; then
    service postgresql start
    started=yes
fi
as_postgres() { runuser -u postgres -- psql -qAtc "$1"; }
[ "$(as_postgres "SELECT 1 FROM pg_roles WHERE rolname = 'hospital'")" = 1 ] ||
    as_postgres "CREATE ROLE hospital LOGIN PASSWORD 'hospital'"
[ "$(as_postgres "SELECT 1 FROM pg_database WHERE datname = 'hospital'")" = 1 ] ||
    as_postgres "CREATE DATABASE hospital OWNER hospital"
PGPASSWORD=hospital psql -h 127.0.0.1 -U hospital -d hospital -q -v ON_ERROR_STOP=1 -f src/App_Data/schema.sql

dotnet build src/App.vbproj

MONO_IOMAP=all fastcgi-mono-server4 /applications=/:"$root/src" /socket=tcp:127.0.0.1:9000 &
fastcgi=$!
nginx -c "$root/nginx.conf" -p "$root/"
for _ in $(seq 60); do
    curl -sf -o /dev/null http://127.0.0.1:8080/Html/HistoryExamnAndTreatPlan.html && break
    sleep 1
done
echo "Serving http://127.0.0.1:8080/Admithistoryphycexamtreatmentplan.aspx"

if [ "${1:-}" = test ]; then
    dotnet test tests/Tests.vbproj
else
    wait "$fastcgi"
fi
