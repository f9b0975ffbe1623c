#!/usr/bin/env bash
# Installs MariaDB when it is missing, starts it on this machine, creates user pos/pos and the
# databases pos_shop and pos_center, and loads the schema. A second run reloads the schema.
set -e
here=$(cd "$(dirname "$0")" && pwd)
if ! command -v mysqld_safe >/dev/null 2>&1; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y mariadb-server
fi
if ! mysqladmin ping --silent >/dev/null 2>&1; then
    mkdir -p /run/mysqld
    chown mysql:mysql /run/mysqld
    (mysqld_safe --user=mysql --bind-address=127.0.0.1 >/dev/null 2>&1 &)
    for i in $(seq 1 60); do
        mysqladmin ping --silent >/dev/null 2>&1 && break
        sleep 1
    done
fi
mysql -u root <<SQL
CREATE USER IF NOT EXISTS 'pos'@'localhost' IDENTIFIED BY 'pos';
DROP DATABASE IF EXISTS pos_shop;
DROP DATABASE IF EXISTS pos_center;
CREATE DATABASE pos_shop CHARACTER SET utf8mb4;
CREATE DATABASE pos_center CHARACTER SET utf8mb4;
GRANT ALL PRIVILEGES ON pos_shop.* TO 'pos'@'localhost';
GRANT ALL PRIVILEGES ON pos_center.* TO 'pos'@'localhost';
SQL
mysql -u root pos_shop < "$here/ShopDB.sql"
mysql -u root pos_center < "$here/CenterDB.sql"
