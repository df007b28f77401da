#!/bin/bash
# Starts the private MariaDB that stands in for SQL Server: its own data folder, 127.0.0.1 only,
# the port from BACKEND_DB_PORT (default 3330). Idempotent: does nothing when it already answers.
set -e
ROOT="$(cd "$(dirname "$0")/.." && pwd)"
PORT="${BACKEND_DB_PORT:-3330}"
DATA="${BACKEND_DB_DATA:-$ROOT/.data/mariadb-$PORT}"
SOCK="$DATA/mysqld.sock"
# SQL Server's own `master` database and system routines (sp_helpdb, DATABASEPROPERTYEX ...) the code calls.
master_db() { mariadb -S "$SOCK" -uroot < "$ROOT/008_ConnectivityCore/src/Scripts/MasterSystem.sql"; }
if mariadb-admin -S "$SOCK" -uroot ping >/dev/null 2>&1; then master_db; exit $?; fi
if mariadb-admin --protocol=tcp -h127.0.0.1 -P"$PORT" -uroot ping >/dev/null 2>&1; then exit 0; fi
if [ ! -d "$DATA/mysql" ]; then
  mkdir -p "$DATA"
  mariadb-install-db --no-defaults --datadir="$DATA" --user=root --auth-root-authentication-method=normal >"$DATA.install.log" 2>&1
fi
# The server reports its plain numeric version (e.g. 10.11.19; the code parses it with System.Version).
nohup mariadbd --no-defaults --datadir="$DATA" --socket="$SOCK" --port="$PORT" --bind-address=127.0.0.1 \
  --user=root --pid-file="$DATA/mysqld.pid" --log-error="$DATA/error.log" --log-bin-trust-function-creators=1 \
  --lower-case-table-names=1 --version="$(mariadbd --version | sed -n 's/.*Ver \([0-9.]*\).*/\1/p')" >/dev/null 2>&1 &
for i in $(seq 1 60); do
  mariadb-admin -S "$SOCK" -uroot ping >/dev/null 2>&1 && { master_db; exit $?; }
  sleep 0.5
done
echo "MariaDB did not start; see $DATA/error.log" >&2
exit 1
