#!/usr/bin/env bash
# Installs what is missing (mono-devel, mariadb-server), starts MariaDB, loads the schema and the
# tests' data into the test database, builds the library, its stubs and the example, and runs the tests.
set -euo pipefail
cd "$(dirname "$0")"
export DI5_DB_SERVER=${DI5_DB_SERVER:-localhost} DI5_DB_NAME=${DI5_DB_NAME:-di5_test}
export DI5_DB_USER=${DI5_DB_USER:-di5} DI5_DB_PASSWORD=${DI5_DB_PASSWORD:-di5}
if ! dpkg -s mono-devel mariadb-server >/dev/null 2>&1; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-devel mariadb-server >/dev/null
fi
mariadb-admin ping >/dev/null 2>&1 || service mariadb start
mariadb <<SQL
DROP DATABASE IF EXISTS \`$DI5_DB_NAME\`;
CREATE DATABASE \`$DI5_DB_NAME\`;
CREATE USER IF NOT EXISTS '$DI5_DB_USER'@'localhost' IDENTIFIED BY '$DI5_DB_PASSWORD';
GRANT ALL ON \`$DI5_DB_NAME\`.* TO '$DI5_DB_USER'@'localhost';
SQL
cat src/schema.sql tests/data.sql | mariadb "$DI5_DB_NAME"
dotnet build example/Example.vbproj
dotnet test tests/DI5DBSummaryReport.Tests.vbproj
