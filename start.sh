#!/usr/bin/env bash
# Builds the site, starts PostgreSQL with the emr role, database and schema, then Mono's FastCGI server
# behind nginx, serving src/ at http://127.0.0.1:8080/. Run it again to restart the site.
set -euo pipefail
cd "$(dirname "$0")"
root=$(pwd)
[ -d node_modules/jquery ] || npm install --no-audit --no-fund
dotnet build src/App.vbproj -nologo -v q

pg_ctlcluster 15 main start 2>/dev/null || true
runuser -u postgres -- psql -q -v ON_ERROR_STOP=1 <<'SQL'
DO $$ BEGIN IF NOT EXISTS (SELECT FROM pg_roles WHERE rolname = 'emr') THEN CREATE ROLE emr LOGIN PASSWORD 'emr'; END IF; END $$;
SELECT 'CREATE DATABASE emr OWNER emr' WHERE NOT EXISTS (SELECT FROM pg_database WHERE datname = 'emr') \gexec
SQL
PGPASSWORD=emr PGOPTIONS=--client-min-messages=warning psql -h 127.0.0.1 -U emr -d emr -q -v ON_ERROR_STOP=1 -f src/App_Data/schema.sql

mkdir -p .run
[ -f .run/fastcgi.pid ] && kill "$(cat .run/fastcgi.pid)" 2>/dev/null || true
[ -f .run/nginx.pid ] && nginx -p "$root/" -c "$root/nginx.conf" -s stop 2>/dev/null || true
sleep 1
nohup fastcgi-mono-server4 /applications=/:"$root/src/" /socket=tcp:127.0.0.1:9000 > .run/fastcgi.log 2>&1 &
echo $! > .run/fastcgi.pid
nginx -p "$root/" -c "$root/nginx.conf"
for i in $(seq 60); do
    curl -sf -o /dev/null http://127.0.0.1:8080/img/HospitalLogo.png && break
    sleep 1
done
echo "The discharge summary: http://127.0.0.1:8080/EMR/IPDischargeSummary.aspx?PT_NO=...&IpNo=...&DsSlno=...&DoCode=..."
