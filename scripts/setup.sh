#!/usr/bin/env bash
# Installs what is missing (Mono, PostgreSQL), starts PostgreSQL and the SQL Server stand-in,
# builds the solution and creates the schema (db/) through the stand-in. BL_PORT (14330) and BL_DB (bl)
# choose the stand-in's port and the PostgreSQL database, in the built settings and test configurations
# (which also send their mail to build/mail).
set -euo pipefail
cd "$(dirname "$0")/.."
export DOTNET_CLI_TELEMETRY_OPTOUT=1 DOTNET_NOLOGO=1
if ! command -v mono >/dev/null || ! command -v pg_ctlcluster >/dev/null || [ ! -d /usr/lib/mono/4.5 ]; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-complete postgresql >/dev/null
fi
pgver=$(ls /usr/lib/postgresql | sort -n | tail -1)
pg_lsclusters -h | grep -q "^$pgver main" || pg_createcluster "$pgver" main >/dev/null
pg_ctlcluster "$pgver" main start 2>/dev/null || true
for _ in $(seq 30); do pg_isready -q -h 127.0.0.1 && break; sleep 1; done
su postgres -c "psql -qtAc \"SELECT 1 FROM pg_roles WHERE rolname='bl'\"" | grep -q 1 \
  || su postgres -c "psql -qc \"CREATE ROLE bl LOGIN SUPERUSER PASSWORD 'bl'\""
port=${BL_PORT:-14330}; db=${BL_DB:-bl}
[ "${FRESH_DB:-1}" = 1 ] && su postgres -c "psql -qc 'DROP DATABASE IF EXISTS $db WITH (FORCE)'"
su postgres -c "psql -qtAc \"SELECT 1 FROM pg_database WHERE datname='$db'\"" | grep -q 1 || su postgres -c "createdb -O bl $db"

dotnet build stubs/SqlServerStandIn -c Release -o build/standin -v q -nologo
dotnet build BL.sln -v q -nologo
sed -i "s/\"Port\": [0-9]*/\"Port\": $port/; s/Database=[A-Za-z0-9_]*/Database=$db/" build/standin/settings.json
for f in tests/*/bin/Debug/*.dll.config examples/*/bin/Debug/*.exe.config; do sed -i "s/127.0.0.1,[0-9]*/127.0.0.1,$port/; s/Initial Catalog=[A-Za-z0-9_]*/Initial Catalog=$db/; s|pickupDirectoryLocation=\"[^\"]*\"|pickupDirectoryLocation=\"$PWD/build/mail\"|" "$f"; done
[ -f build/standin.pid ] && kill "$(cat build/standin.pid)" 2>/dev/null && sleep 0.5
dotnet build/standin/SqlServerStandIn.dll --run db/tables/*.sql db/functions/*.sql
nohup dotnet build/standin/SqlServerStandIn.dll > build/standin.log 2>&1 &
echo $! > build/standin.pid
for _ in $(seq 60); do (echo > /dev/tcp/127.0.0.1/$port) 2>/dev/null && break; sleep 0.5; done
