#!/usr/bin/env bash
# Stand-in for head office's Oracle server: starts Debian's MariaDB on 127.0.0.1:3307 with a data
# folder of its own (MT0103_DB_DIR, default /tmp/mt0103-mariadb) in sql_mode=ORACLE, creates the
# database and user that src/INI/共通設定.xml names (MATE, mate/mate) and loads db/ into it.
# Safe to run when the server is already running; db/ is loaded again only when it has changed.
set -eu
here=$(cd "$(dirname "$0")/.." && pwd)
dir=${MT0103_DB_DIR:-/tmp/mt0103-mariadb}
port=3307
sock="$dir/mysqld.sock"
client() { mariadb --no-defaults -uroot --socket="$sock" "$@"; }

mkdir -p "$dir"
if ! client -e "SELECT 1" >/dev/null 2>&1; then
  if [ ! -d "$dir/data/mysql" ]; then
    mariadb-install-db --no-defaults --user=root --datadir="$dir/data" --auth-root-authentication-method=normal >"$dir/install.log" 2>&1
  fi
  mariadbd --no-defaults --user=root --datadir="$dir/data" --socket="$sock" --port=$port \
    --bind-address=127.0.0.1 --sql-mode=ORACLE --character-set-server=utf8mb4 \
    --log-error="$dir/error.log" --pid-file="$dir/mysqld.pid" &
  for _ in $(seq 1 60); do client -e "SELECT 1" >/dev/null 2>&1 && break; sleep 0.5; done
  client -e "SELECT 1" >/dev/null
fi
# (Re)load db/ when the database is missing or db/ changed since it was loaded.
sum=$(cat "$here"/db/*.sql | sha1sum)
if ! client -e "USE MATE" >/dev/null 2>&1 || [ "$sum" != "$(cat "$dir/db.sum" 2>/dev/null)" ]; then
  client -e "DROP DATABASE IF EXISTS MATE; CREATE DATABASE MATE CHARACTER SET utf8mb4;
    CREATE USER IF NOT EXISTS 'mate'@'127.0.0.1' IDENTIFIED BY 'mate';
    CREATE USER IF NOT EXISTS 'mate'@'localhost' IDENTIFIED BY 'mate';
    GRANT ALL ON MATE.* TO 'mate'@'127.0.0.1';
    GRANT ALL ON MATE.* TO 'mate'@'localhost';"
  client MATE < "$here/db/schema.sql"
  client MATE < "$here/db/data.sql"
  echo "$sum" > "$dir/db.sum"
fi
echo "MariaDB ready on 127.0.0.1:$port (database MATE)"
