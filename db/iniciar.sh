#!/usr/bin/env bash
# Starts a MariaDB server of its own on loopback: db/iniciar.sh DATADIR PORT
# The first time it creates the data folder, the modecom database and user, and loads
# db/schema.sql. It returns once the server answers; the server keeps running.
set -euo pipefail
datos=$(realpath -m "$1"); puerto=$2
schema="$(cd "$(dirname "$0")" && pwd)/schema.sql"
nuevo=0
if [ ! -d "$datos/mysql" ]; then
  mkdir -p "$datos"
  mariadb-install-db --no-defaults --datadir="$datos" --user=root --auth-root-authentication-method=socket >/dev/null
  nuevo=1
fi
if ! mariadb-admin --no-defaults --socket="$datos/mysqld.sock" -uroot ping >/dev/null 2>&1; then
  mariadbd --no-defaults --datadir="$datos" --socket="$datos/mysqld.sock" --pid-file="$datos/mysqld.pid" \
    --bind-address=127.0.0.1 --port="$puerto" --user=root --skip-log-bin >"$datos/mariadb.log" 2>&1 &
  for _ in $(seq 60); do
    mariadb-admin --no-defaults --socket="$datos/mysqld.sock" -uroot ping >/dev/null 2>&1 && break
    sleep 0.5
  done
  mariadb-admin --no-defaults --socket="$datos/mysqld.sock" -uroot ping >/dev/null 2>&1 || { tail -5 "$datos/mariadb.log" >&2; exit 1; }
fi
if [ "$nuevo" = 1 ]; then
  mariadb --no-defaults --socket="$datos/mysqld.sock" -uroot <<SQL
CREATE DATABASE modecom CHARACTER SET utf8mb4;
CREATE USER 'modecom'@'127.0.0.1' IDENTIFIED BY 'modecom';
CREATE USER 'modecom'@'localhost' IDENTIFIED BY 'modecom';
GRANT ALL ON modecom.* TO 'modecom'@'127.0.0.1';
GRANT ALL ON modecom.* TO 'modecom'@'localhost';
SQL
  mariadb --no-defaults --socket="$datos/mysqld.sock" -uroot modecom < "$schema"
fi
