#!/bin/bash
# Starts MariaDB if it is not running, then creates the database posinventory anew from db/schema.sql.
set -euo pipefail
cd "$(dirname "$0")/.."
mkdir -p run
if ! mariadb-admin ping >/dev/null 2>&1; then
    mkdir -p /run/mysqld && chown mysql:mysql /run/mysqld
    mariadbd --user=mysql >run/mariadb.log 2>&1 &
    echo $! >run/mariadb.pid
    for i in $(seq 60); do
        mariadb-admin ping >/dev/null 2>&1 && break
        sleep 1
    done
    mariadb-admin ping >/dev/null
fi
mariadb <<'SQL'
DROP DATABASE IF EXISTS posinventory;
CREATE DATABASE posinventory CHARACTER SET utf8mb4;
CREATE USER IF NOT EXISTS 'posuser'@'127.0.0.1' IDENTIFIED BY 'pospass';
CREATE USER IF NOT EXISTS 'posuser'@'localhost' IDENTIFIED BY 'pospass';
GRANT ALL ON posinventory.* TO 'posuser'@'127.0.0.1', 'posuser'@'localhost';
SQL
mariadb posinventory <db/schema.sql
