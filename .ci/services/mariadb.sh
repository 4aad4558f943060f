#!/usr/bin/env bash
# MariaDB on 127.0.0.1:3306 (lower_case_table_names=1), database and user "backoffice", loaded from db/*.sql.
set -e
root=$(cd "$(dirname "$0")/../.." && pwd)
data=/var/tmp/backoffice-mariadb
sock=/var/tmp/backoffice-mariadb.sock
if ! mariadb-admin --socket=$sock ping >/dev/null 2>&1; then
  if [ ! -d $data/mysql ]; then
    mkdir -p $data
    mariadb-install-db --user=root --datadir=$data --lower-case-table-names=1 --auth-root-authentication-method=socket >/dev/null
  fi
  (mariadbd --user=root --datadir=$data --socket=$sock --port=3306 --bind-address=127.0.0.1 \
     --lower-case-table-names=1 --skip-log-bin --log-error=$data/error.log >/dev/null 2>&1 &)
  for _ in $(seq 60); do mariadb-admin --socket=$sock ping >/dev/null 2>&1 && break; sleep 0.5; done
fi
{
  echo "DROP DATABASE IF EXISTS backoffice; CREATE DATABASE backoffice CHARACTER SET utf8mb4;"
  echo "CREATE USER IF NOT EXISTS 'backoffice'@'%' IDENTIFIED BY 'backoffice';"
  echo "CREATE USER IF NOT EXISTS 'backoffice'@'localhost' IDENTIFIED BY 'backoffice';"
  echo "GRANT ALL ON backoffice.* TO 'backoffice'@'%'; GRANT ALL ON backoffice.* TO 'backoffice'@'localhost';"
} | mariadb --socket=$sock
for f in "$root"/db/*.sql; do
  [ -e "$f" ] && mariadb --socket=$sock backoffice < "$f"
done
echo "mariadb: ready on 127.0.0.1:3306"
