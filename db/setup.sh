#!/usr/bin/env bash
# Installs MariaDB and its ODBC driver where missing, starts the server if it isn't running and
# loads db/schema.sql. Source it: it exports ODBCINI, pointing at db/odbc.ini.
db_dir=$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)
if [ ! -x /usr/sbin/mariadbd ] || ! odbcinst -q -d 2>/dev/null | grep -q "MariaDB Unicode"; then
    apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mariadb-server unixodbc odbc-mariadb >/dev/null
fi
mariadb-admin ping >/dev/null 2>&1 || /etc/init.d/mariadb start >/dev/null
mariadb < "$db_dir/schema.sql"
export ODBCINI="$db_dir/odbc.ini"
