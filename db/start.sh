#!/bin/bash
# Starts the MariaDB server that the reports read: installs Debian's mariadb-server where it is missing,
# runs it with lower_case_table_names=1 (the report SQL mixes the case of table names), and makes the
# database and user of the default connection string, with the schema in src/schema.sql.
set -e
cd "$(dirname "$0")/.."
if [ ! -x /usr/sbin/mariadbd ]; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y mariadb-server
fi
printf '[mysqld]\nlower_case_table_names=1\n' > /etc/mysql/mariadb.conf.d/99-stockonlyreports.cnf
if [ "$(mariadb -NBe 'select @@lower_case_table_names' 2>/dev/null)" != 1 ]; then
    service mariadb stop >/dev/null 2>&1 || true
    service mariadb start
fi
mariadb -e "CREATE DATABASE IF NOT EXISTS stockreports;
    CREATE USER IF NOT EXISTS 'stockreports'@'localhost' IDENTIFIED BY 'stockreports';
    GRANT ALL ON \`stockreports%\`.* TO 'stockreports'@'localhost';"
mariadb stockreports < src/schema.sql
