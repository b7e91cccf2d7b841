#!/bin/bash
# 代替: Oracle サーバーの代わりに PostgreSQL 15 を起動する（127.0.0.1:54329、DB/ユーザー ts0807、パスワード ts0807）。
# 初回はクラスタを作り src/SQL/TS0807.sql、stubs/db/oracle.sql、stubs/db/sample.sql を読み込む。
# 起動済みなら何もしない。--reload でデータベースを作り直して読み込み直す。
set -e
ROOT=$(cd "$(dirname "$0")/../.." && pwd)
BIN=/usr/lib/postgresql/15/bin
DATA=/tmp/ts0807db
PORT=54329
AS=(); [ "$(id -u)" = 0 ] && AS=(runuser -u postgres --)
cd /tmp
SQL() { "${AS[@]}" psql -X -q -h $DATA -p $PORT -U postgres -d postgres -v ON_ERROR_STOP=1 "$@"; }

if "${AS[@]}" $BIN/pg_ctl -D $DATA status >/dev/null 2>&1; then
    [ "$1" = "--reload" ] || exit 0
else
    if [ ! -f $DATA/PG_VERSION ]; then
        mkdir -p $DATA
        [ "$(id -u)" = 0 ] && chown postgres: $DATA
        chmod 700 $DATA
        "${AS[@]}" $BIN/initdb -D $DATA -U postgres -E UTF8 --locale=C --auth-local=trust --auth-host=scram-sha-256 >/dev/null
    fi
    "${AS[@]}" $BIN/pg_ctl -D $DATA -l $DATA/server.log -w -o "-h 127.0.0.1 -p $PORT -k $DATA" start >/dev/null
fi

[ -n "$(SQL -tAc "SELECT 1 FROM pg_roles WHERE rolname='ts0807'")" ] || SQL -c "CREATE ROLE ts0807 LOGIN PASSWORD 'ts0807'"
if [ "$1" = "--reload" ] || [ -z "$(SQL -tAc "SELECT 1 FROM pg_database WHERE datname='ts0807'")" ]; then
    SQL -c "SET client_min_messages TO warning" -c "DROP DATABASE IF EXISTS ts0807 WITH (FORCE)" -c "CREATE DATABASE ts0807 OWNER ts0807 ENCODING 'UTF8' TEMPLATE template0"
    for f in src/SQL/TS0807.sql stubs/db/oracle.sql stubs/db/sample.sql; do
        PGPASSWORD=ts0807 PGCLIENTENCODING=UTF8 psql -X -q -h 127.0.0.1 -p $PORT -U ts0807 -d ts0807 -v ON_ERROR_STOP=1 -f "$ROOT/$f"
    done
fi
