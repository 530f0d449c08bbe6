#!/bin/bash
# Stands in for SQL Server: PostgreSQL 15 from Debian, database mobilrental made from src/App_Data/MobilRental.sql.
# Installs what is missing (PostgreSQL, Mono, the web host), starts PostgreSQL and builds src/.
# With a data file as argument it makes the database anew and loads that file after the schema.
set -e
cd "$(dirname "$0")/.."
Packages="postgresql mono-complete mono-fastcgi-server4 nginx-light"
dpkg -s $Packages >/dev/null 2>&1 || { apt-get update -qq; DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $Packages >/dev/null; }
pg_ctlcluster 15 main start &>/dev/null || true
pg() { runuser -u postgres -- psql -qX -v ON_ERROR_STOP=1 "$@"; }
pg -c "ALTER USER postgres PASSWORD 'postgres'"
[ -n "$1" ] && pg -c "DROP DATABASE IF EXISTS mobilrental WITH (FORCE)"
if pg -c "CREATE DATABASE mobilrental" 2>/dev/null; then
  pg -d mobilrental < src/App_Data/MobilRental.sql
  [ -n "$1" ] && pg -d mobilrental < "$1"
fi
dotnet build src/App.vbproj -v q -nologo
