#!/bin/sh
# Stand-in for the SQL Server that SIMSample names: starts Debian's MariaDB on this machine with
# database SIMDemo, user sa and the schema SIMSample/SIMDemo.sql, and maps dbserver.example to
# 127.0.0.1. Runs again without harm: what exists already is left as it is.
set -e
top=$(cd "$(dirname "$0")/.." && pwd)
cnf=/etc/mysql/mariadb.conf.d/60-simdemo.cnf
grep -q dbserver.example /etc/hosts || echo '127.0.0.1 dbserver.example' >> /etc/hosts
if [ ! -f $cnf ]; then
    # The code spells SIMRef, simRef and SIMREF.
    printf '[mysqld]\nlower_case_table_names=1\n' > $cnf
    service mariadb stop >/dev/null 2>&1 || true
fi
mysqladmin ping >/dev/null 2>&1 || service mariadb start
if ! mysql -e 'USE SIMDemo' 2>/dev/null; then
    mysql -e "CREATE DATABASE SIMDemo;
        CREATE USER IF NOT EXISTS 'sa'@'%' IDENTIFIED BY 'YOUR_PASSWORD';
        GRANT ALL ON SIMDemo.* TO 'sa'@'%';"
    mysql SIMDemo < "$top/SIMSample/SIMDemo.sql"
fi
