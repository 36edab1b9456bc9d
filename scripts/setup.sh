#!/usr/bin/env bash
# Installs what is missing (Mono, PostgreSQL), starts PostgreSQL and the SQL Server stand-in,
# builds the solution and creates the schema (db/*.sql) through the stand-in.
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
if [ "${FRESH_DB:-1}" = 1 ]; then
  su postgres -c "psql -qc 'DROP DATABASE IF EXISTS bl WITH (FORCE)'"
fi
su postgres -c "psql -qtAc \"SELECT 1 FROM pg_database WHERE datname='bl'\"" | grep -q 1 || su postgres -c "createdb -O bl bl"

dotnet build stubs/SqlServerStandIn -c Release -o build/standin -v q -nologo
dotnet build BL.sln -v q -nologo
pkill -f 'build/standin/SqlServerStandIn' 2>/dev/null || true
dotnet build/standin/SqlServerStandIn.dll --run db/tables/*.sql db/functions/*.sql
nohup dotnet build/standin/SqlServerStandIn.dll > build/standin.log 2>&1 &
port=$(python3 -c "import json;print(json.load(open('build/standin/settings.json'))['Port'])")
for _ in $(seq 60); do (echo > /dev/tcp/127.0.0.1/$port) 2>/dev/null && break; sleep 0.5; done
