#!/usr/bin/env bash
# Starts the program's private PostgreSQL on 127.0.0.1:54554, its data in db/data (ignored by git),
# and loads db/schema.sql into database mt0554 on the first start. Run as root, the server runs as
# the postgres user.
set -e
cd "$(dirname "$0")"
PORT=54554
BIN=$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -n 1)
DATA=$PWD/data
as_pg() { if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi; }
if [ ! -s "$DATA/PG_VERSION" ]; then
    mkdir -p "$DATA"
    [ "$(id -u)" = 0 ] && chown postgres "$DATA"
    as_pg "$BIN/initdb" -D "$DATA" -U postgres --auth=trust -E UTF8 --locale=C >/dev/null
    NEW=1
fi
as_pg "$BIN/pg_ctl" -D "$DATA" status >/dev/null 2>&1 ||
    as_pg "$BIN/pg_ctl" -D "$DATA" -o "-h 127.0.0.1 -p $PORT -k /tmp" -l "$DATA/server.log" -w start >/dev/null
if [ -n "$NEW" ]; then
    "$BIN/createdb" -h 127.0.0.1 -p $PORT -U postgres mt0554
    "$BIN/psql" -q -h 127.0.0.1 -p $PORT -U postgres -d mt0554 -v ON_ERROR_STOP=1 -f schema.sql
fi
