#!/usr/bin/env bash
# Installs what the add-on needs, starts PostgreSQL with src/schema.sql, builds, and runs the tests.
set -euo pipefail
cd "$(dirname "$0")"
export DEBIAN_FRONTEND=noninteractive
apt-get update -qq
apt-get install -y -qq mono-complete xvfb unixodbc odbc-postgresql postgresql >/dev/null
pg_ctlcluster 15 main start || pg_ctlcluster 15 main status
su postgres -c psql <<'SQL'
SELECT 'CREATE ROLE crystalbox LOGIN PASSWORD ''crystalbox''' WHERE NOT EXISTS (SELECT 1 FROM pg_roles WHERE rolname = 'crystalbox')\gexec
SELECT 'CREATE DATABASE crystalbox OWNER crystalbox' WHERE NOT EXISTS (SELECT 1 FROM pg_database WHERE datname = 'crystalbox')\gexec
SQL
PGPASSWORD=crystalbox psql -q -h localhost -U crystalbox -d crystalbox -f src/schema.sql
dotnet build tests/B1CrystalBoxAddon.Tests.vbproj -nologo -v q
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
MONO_IOMAP=all mono "$packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe" tests/bin/Debug/net48/B1CrystalBoxAddon.Tests.dll -noshadow | tee /tmp/xunit.out || rc=$?
awk -F'[:,] *' '/Total:/ { print $2 - $4 - $6 - $8 " passed, " $4 + $6 " failed" }' /tmp/xunit.out
exit "${rc:-0}"
