#!/usr/bin/env bash
# Starts a private MariaDB server (127.0.0.1:3310, data in db/.data) if it is not running,
# then builds database dbo from nothing: schema.sql, then every other db/*.sql in name order.
# Needs Debian's mariadb-server installed (nothing is installed here).
set -euo pipefail
DB="$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)"
DATA="$DB/.data"
SOCK="$DATA/mysqld.sock"
PORT=3310
SERVER="$(command -v mariadbd || command -v mysqld || ls /usr/sbin/mariadbd /usr/sbin/mysqld 2>/dev/null | head -1)"
CLIENT="$(command -v mariadb || command -v mysql)"
ADMIN="$(command -v mariadb-admin || command -v mysqladmin)"
INSTALL="$(command -v mariadb-install-db || command -v mysql_install_db)"
ME="$(id -un)"

ping_db() { "$ADMIN" --no-defaults -uroot --socket="$SOCK" ping >/dev/null 2>&1; }

if ! ping_db; then
  if [ ! -d "$DATA/mysql" ]; then
    mkdir -p "$DATA"
    "$INSTALL" --no-defaults --user="$ME" --datadir="$DATA" --auth-root-authentication-method=normal \
      --skip-test-db >"$DATA/install.log" 2>&1 || { cat "$DATA/install.log"; exit 1; }
  fi
  nohup "$SERVER" --no-defaults --user="$ME" --datadir="$DATA" --socket="$SOCK" \
    --port=$PORT --bind-address=127.0.0.1 --pid-file="$DATA/mysqld.pid" --log-error="$DATA/error.log" \
    --skip-log-bin --log-bin-trust-function-creators=1 \
    --character-set-server=utf8mb4 --collation-server=utf8mb4_general_ci </dev/null >/dev/null 2>&1 &
  for i in $(seq 1 60); do ping_db && break; sleep 0.5; done
  ping_db || { echo "MariaDB did not start; see $DATA/error.log" >&2; tail -20 "$DATA/error.log" >&2; exit 1; }
fi

run() { "$CLIENT" --no-defaults -uroot --socket="$SOCK" --default-character-set=utf8mb4 "$@"; }

run <<'SQL'
DROP DATABASE IF EXISTS dbo;
CREATE DATABASE dbo CHARACTER SET utf8mb4 COLLATE utf8mb4_general_ci;
CREATE USER IF NOT EXISTS 's10'@'127.0.0.1' IDENTIFIED BY 's10';
CREATE USER IF NOT EXISTS 's10'@'localhost' IDENTIFIED BY 's10';
GRANT ALL PRIVILEGES ON *.* TO 's10'@'127.0.0.1';
GRANT ALL PRIVILEGES ON *.* TO 's10'@'localhost';
SQL

run dbo <"$DB/schema.sql"
for f in "$DB"/*.sql; do
  [ "$(basename "$f")" = schema.sql ] && continue
  run dbo <"$f" || { echo "failed: $f" >&2; exit 1; }
done
echo "database dbo ready on 127.0.0.1:$PORT"
