#!/bin/bash
# Starts the stand-in for SQL Server: Debian's MariaDB on 127.0.0.1:3307 with a data folder of its
# own (.db/), SQL Server's bracket quoting (sql-mode MSSQL), database dbo and the schema files
# loaded. Run with "fresh" to drop dbo and load the schemas anew. A server already running is kept.
set -e
cd "$(dirname "$0")"
DATA="$PWD/.db"
SOCK="$DATA/mysqld.sock"
ME="$(whoami)"
if ! mariadb-admin --no-defaults --socket="$SOCK" -u root ping >/dev/null 2>&1; then
    if [ ! -d "$DATA/data/mysql" ]; then
        mkdir -p "$DATA/data"
        mariadb-install-db --no-defaults --datadir="$DATA/data" --user="$ME" \
            --auth-root-authentication-method=normal >"$DATA/install.log" 2>&1
    fi
    mariadbd --no-defaults --datadir="$DATA/data" --socket="$SOCK" --pid-file="$DATA/mysqld.pid" \
        --log-error="$DATA/error.log" --user="$ME" --bind-address=127.0.0.1 --port=3307 \
        --sql-mode=MSSQL,STRICT_ALL_TABLES --character-set-server=utf8mb4 2>>"$DATA/error.log" &
    for i in $(seq 60); do
        mariadb-admin --no-defaults --socket="$SOCK" -u root ping >/dev/null 2>&1 && break
        sleep 1
    done
fi
SQL="mariadb --no-defaults --socket=$SOCK -u root"
[ "$1" = fresh ] && $SQL -e "DROP DATABASE IF EXISTS dbo"
if [ -z "$($SQL -N -e "SHOW DATABASES LIKE 'dbo'")" ]; then
    $SQL -e "CREATE DATABASE dbo; CREATE USER IF NOT EXISTS club@'127.0.0.1' IDENTIFIED BY 'club';
             GRANT ALL ON dbo.* TO club@'127.0.0.1'"
    for f in ClubStarterKitData/src/*.sql UpdateTables/src/*.sql stubs/*.sql; do
        [ -f "$f" ] && $SQL dbo <"$f"
    done
fi
echo "MariaDB is running on 127.0.0.1:3307, database dbo"
