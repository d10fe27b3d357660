#!/bin/bash
# Stand-in for the program's SQL Server: starts a MariaDB server on 127.0.0.1:3307 with its data
# in $LANVEVIK_DB (default /tmp/lanvevik-db), loads src/schema.sql into the database zetesis with
# the user that stubs/C/windows/zetesis.ini names, and does nothing where that server already runs.
set -e
dir=${LANVEVIK_DB:-/tmp/lanvevik-db}
root=$(cd "$(dirname "$0")/.." && pwd)
run() { mariadb --no-defaults --socket="$dir/socket" "$@"; }
up() { mariadb-admin --no-defaults --socket="$dir/socket" ping >/dev/null 2>&1; }
up && exit 0
mkdir -p "$dir"
if [ ! -d "$dir/data" ]; then
    mariadb-install-db --no-defaults --datadir="$dir/data" --user="$(id -un)" >"$dir/install.log"
    new=1
fi
mariadbd --no-defaults --datadir="$dir/data" --socket="$dir/socket" --pid-file="$dir/pid" \
    --bind-address=127.0.0.1 --port=3307 --skip-name-resolve --lower-case-table-names=1 \
    --user="$(id -un)" >"$dir/server.log" 2>&1 &
for i in $(seq 60); do
    up && break
    sleep 1
done
if [ -n "$new" ]; then
    run -e "CREATE DATABASE zetesis; CREATE USER lanvevik IDENTIFIED BY 'lanvevik';
        GRANT ALL ON zetesis.* TO lanvevik;"
    run zetesis <"$root/src/schema.sql"
fi
