#!/bin/bash
# Starts or stops the database behind the SQL Server stand-in: a private MariaDB (data in
# $ICDAS_DB_RUN, default /tmp/icdas-mariadb) loaded with 003_TalveNor/Database/*.sql, and
# stubs/sqlserver_standin.py on 127.0.0.1:14330 (its settings: stubs/sqlserver_standin.ini).
#   bash stubs/db.sh start | stop
set -euo pipefail
cd "$(dirname "$0")/.."
RUN=${ICDAS_DB_RUN:-/tmp/icdas-mariadb}
SOCK=$RUN/mariadb.sock
mkdir -p "$RUN"

wait_for() { for _ in $(seq 1 100); do eval "$1" >/dev/null 2>&1 && return 0; sleep 0.2; done; echo "timed out: $1" >&2; return 1; }

case "${1:-}" in
start)
    if [ ! -d "$RUN/data/mysql" ]; then
        mariadb-install-db --no-defaults --datadir="$RUN/data" --auth-root-authentication-method=normal \
            --user="$(whoami)" >"$RUN/install.log" 2>&1
    fi
    mariadbd --no-defaults --datadir="$RUN/data" --socket="$SOCK" --pid-file="$RUN/mariadb.pid" \
        --skip-networking --lower_case_table_names=1 \
        --character-set-server=utf8mb4 --collation-server=utf8mb4_general_ci \
        --sql-mode=NO_BACKSLASH_ESCAPES,NO_ENGINE_SUBSTITUTION --skip-log-bin --user="$(whoami)" \
        >"$RUN/mariadb.log" 2>&1 &
    wait_for "mariadb-admin --socket='$SOCK' -uroot ping"
    # Each file into the main database and, the same, into the archive and history databases (the
    # pages read those through the report builder's DBType; a history restore replaces the latter).
    for f in 003_TalveNor/Database/*.sql; do
        for db in ICDAS_3_0 ICDAS_3_0_Archive ICDAS_3_0_History; do
            sed "s/^USE ICDAS_3_0;/USE $db;/" "$f" | mariadb --socket="$SOCK" -uroot
        done
    done
    sed "s#^mariadb_unix_socket *=.*#mariadb_unix_socket = $SOCK#" stubs/sqlserver_standin.ini >"$RUN/standin.ini"
    ICDAS_STANDIN_INI="$RUN/standin.ini" /usr/bin/python3 stubs/sqlserver_standin.py >"$RUN/standin.log" 2>&1 &
    echo $! >"$RUN/standin.pid"
    wait_for "exec 3<>/dev/tcp/127.0.0.1/14330"
    echo "database and SQL Server stand-in started"
    ;;
stop)
    [ -f "$RUN/standin.pid" ] && kill "$(cat "$RUN/standin.pid")" 2>/dev/null || true
    [ -f "$RUN/mariadb.pid" ] && kill "$(cat "$RUN/mariadb.pid")" 2>/dev/null || true
    rm -f "$RUN/standin.pid"
    ;;
*) echo "usage: $0 start|stop" >&2; exit 2 ;;
esac
