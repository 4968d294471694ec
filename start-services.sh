#!/usr/bin/env bash
# Starts what the tests and the example need, as root: MariaDB when it is not running, the WELNONO
# database and its login, the schema (src/Database/WELNONO.sql), then the SQL Server stand-in
# (stubs/SqlServerStandin) on 127.0.0.1:1433; waits until the stand-in accepts connections.
set -euo pipefail
cd "$(dirname "$0")"
if ! mysqladmin ping --silent 2>/dev/null; then
  mkdir -p /run/mysqld && chown mysql:mysql /run/mysqld
  (mysqld_safe > /tmp/welnono-mariadb.log 2>&1 &)
  for i in $(seq 60); do mysqladmin ping --silent 2>/dev/null && break; sleep 1; done
fi
mysql -uroot <<'SQL'
CREATE DATABASE IF NOT EXISTS WELNONO;
CREATE USER IF NOT EXISTS 'welnono'@'localhost' IDENTIFIED BY 'welnono';
CREATE USER IF NOT EXISTS 'welnono'@'127.0.0.1' IDENTIFIED BY 'welnono';
GRANT ALL ON WELNONO.* TO 'welnono'@'localhost';
GRANT ALL ON WELNONO.* TO 'welnono'@'127.0.0.1';
SQL
mysql -uroot WELNONO < src/Database/WELNONO.sql
listening() { (exec 3<>/dev/tcp/127.0.0.1/1433) 2>/dev/null; }
if ! listening; then
  dotnet build stubs/SqlServerStandin/SqlServerStandin.vbproj -c Release -v q -nologo
  (nohup mono stubs/SqlServerStandin/bin/Release/net48/SqlServerStandin.exe > /tmp/welnono-standin.log 2>&1 &)
  for i in $(seq 60); do listening && break; sleep 1; done
fi
listening || { echo "the SQL Server stand-in did not start"; exit 1; }
