#!/usr/bin/env bash
# Starts MariaDB as the stand-in for the YunApp shop's MySQL server: points the host names that
# SyncOrders names at this machine (/etc/hosts), lets root log in over TCP with the password that
# YunAppCon gives, and creates the databases marke and marke<API_008 of the demo source> from
# yunapp.sql. Needs root and Debian's mariadb-server.
set -eu
here="$(cd "$(dirname "$0")" && pwd)"
grep -q "www2.shop.example" /etc/hosts || echo "127.0.0.1 www2.shop.example shop.example" >> /etc/hosts
printf '[mysqld]\nskip-name-resolve\nbind-address=127.0.0.1\n' > /etc/mysql/mariadb.conf.d/99-syncorders.cnf
mysqladmin ping >/dev/null 2>&1 || service mariadb start >/dev/null
for i in $(seq 30); do mysqladmin ping >/dev/null 2>&1 && break; sleep 1; done
pw=$(grep -o 'www2.shop.example;uid=root;pwd=[^;]*' "$here/../../src/SyncOrders.vb" | head -1 | sed 's/.*pwd=//')
mariadb -e "CREATE USER IF NOT EXISTS 'root'@'127.0.0.1' IDENTIFIED BY '$pw'; GRANT ALL ON *.* TO 'root'@'127.0.0.1'; FLUSH PRIVILEGES;"
for db in marke markedemo; do
  mariadb -e "CREATE DATABASE IF NOT EXISTS \`$db\` DEFAULT CHARACTER SET utf8mb4"
  mariadb "$db" < "$here/yunapp.sql"
done
echo "MariaDB ready for YunApp (marke, markedemo)"
