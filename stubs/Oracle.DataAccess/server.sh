#!/usr/bin/env bash
# Stand-in for the Oracle head-office server: a MariaDB server (Debian's mariadb-server) on this
# machine's loopback, in sql_mode ORACLE,EMPTY_STRING_IS_NULL, on a data folder of its own.
#   server.sh start            start it when it is not running (port H0601MH_DB_PORT, 33061)
#   server.sh load <database>  (re)create that database from db/schema.sql
set -e
root=$(cd "$(dirname "$0")/../.." && pwd)
data=${H0601MH_DB_DIR:-$root/.db}
port=${H0601MH_DB_PORT:-33061}
sock=$data/mysqld.sock
client() { mariadb --socket="$sock" -uroot "$@"; }
case "$1" in
start)
  if client -e 'select 1' >/dev/null 2>&1; then exit 0; fi
  if [ ! -d "$data/mysql" ]; then
    mkdir -p "$data"
    mariadb-install-db --no-defaults --datadir="$data" --user="$(id -un)" --auth-root-authentication-method=socket >/dev/null
  fi
  mariadbd --no-defaults --datadir="$data" --socket="$sock" --port="$port" --bind-address=127.0.0.1 \
    --user="$(id -un)" --pid-file="$data/mysqld.pid" --log-error="$data/error.log" \
    --sql-mode=ORACLE,EMPTY_STRING_IS_NULL --character-set-server=utf8mb4 --collation-server=utf8mb4_bin \
    --lower-case-table-names=1 --skip-log-bin </dev/null >/dev/null 2>&1 3>&- 4>&- 5>&- 6>&- 7>&- 8>&- 9>&- &
  for i in $(seq 60); do client -e 'select 1' >/dev/null 2>&1 && break; sleep 1; done
  client -e "CREATE USER IF NOT EXISTS 'MATE'@'127.0.0.1' IDENTIFIED BY 'MATE'; GRANT ALL ON *.* TO 'MATE'@'127.0.0.1'"
  ;;
load)
  db=${2:-H0601MH}
  client -e "DROP DATABASE IF EXISTS \`$db\`; CREATE DATABASE \`$db\`"
  client --database="$db" < "$root/db/schema.sql"
  ;;
esac
