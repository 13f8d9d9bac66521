#!/bin/bash
# Runs a private MariaDB for the ADODB stand-in, with database OBRIVIO loaded from src/db/schema.sql.
#   mariadb.sh start DIR PORT   set up DIR if new, start on 127.0.0.1:PORT, (re)load the schema
#   mariadb.sh stop DIR         stop the server started in DIR

mariadb_sh() (
    set -e
    here=$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)
    mkdir -p "$2"
    dir=$(cd "$2" && pwd)
    case $1 in
    start)
        if [ ! -d "$dir/data/mysql" ]; then
            mariadb-install-db --no-defaults --datadir="$dir/data" --user=root \
                --auth-root-authentication-method=normal --skip-test-db >"$dir/install.log" 2>&1
        fi
        mariadbd --no-defaults --datadir="$dir/data" --socket="$dir/sock" --pid-file="$dir/pid" \
            --bind-address=127.0.0.1 --port="$3" --skip-grant-tables --user=root \
            </dev/null >"$dir/server.log" 2>&1 &
        for _ in $(seq 30); do
            mariadb --no-defaults --socket="$dir/sock" -e 'SELECT 1' >/dev/null 2>&1 && break
            sleep 1
        done
        mariadb --no-defaults --socket="$dir/sock" -e 'DROP DATABASE IF EXISTS OBRIVIO; CREATE DATABASE OBRIVIO'
        mariadb --no-defaults --socket="$dir/sock" OBRIVIO <"$here/../../src/db/schema.sql"
        ;;
    stop)
        pid=$(cat "$dir/pid")
        kill "$pid"
        while kill -0 "$pid" 2>/dev/null; do sleep 0.5; done
        ;;
    *)
        echo "usage: mariadb.sh start DIR PORT | stop DIR" >&2
        exit 2
        ;;
    esac
)

mariadb_sh "$@"
