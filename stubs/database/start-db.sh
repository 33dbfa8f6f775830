#!/bin/sh
# Starts the stand-in point-of-sale database (MariaDB) on this machine and loads a fresh copy of
# its schema and sample data: database pos, user pos, password pos.
set -e
cd "$(dirname "$0")"
service mariadb start >/dev/null 2>&1 || service mysql start >/dev/null
mysql -u root <<SQL
CREATE DATABASE IF NOT EXISTS pos CHARACTER SET utf8;
CREATE USER IF NOT EXISTS 'pos'@'127.0.0.1' IDENTIFIED BY 'pos';
CREATE USER IF NOT EXISTS 'pos'@'localhost' IDENTIFIED BY 'pos';
GRANT ALL ON pos.* TO 'pos'@'127.0.0.1';
GRANT ALL ON pos.* TO 'pos'@'localhost';
SQL
mysql -u root pos < schema.sql
mysql -u root pos < data.sql
