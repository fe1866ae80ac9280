#!/usr/bin/env bash
# Starts MariaDB, loads the schema (both databases start empty) and the SQL files given as
# arguments, then starts the SQL Server stand-in (stubs/SqlServerTds) on 127.0.0.1:1433.
set -euo pipefail
cd "$(dirname "$0")/.."
mariadb -e 'select 1' >/dev/null 2>&1 || service mariadb start
mariadb < db/esquema.sql
for f in "$@"; do mariadb < "$f"; done
if ! (exec 3<>/dev/tcp/127.0.0.1/1433) 2>/dev/null; then
  dotnet build -c Release stubs/SqlServerTds/SqlServerTds.csproj >/dev/null
  nohup dotnet stubs/SqlServerTds/bin/Release/net10.0/SqlServerTds.dll >/tmp/SqlServerTds.log 2>&1 &
  for _ in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/1433) 2>/dev/null && break; sleep 0.2; done
fi
