#!/bin/bash
# Starts (or stops) the whole system on this machine: the database, the site, the stand-ins for
# the devices and outside servers, the server service (002) and the local service (001).
#   bash run.sh start | stop        (build first: dotnet build ICDAS.slnx)
#   bash run.sh restart server|local  (what the services' restart scripts run)
# Process ids and logs are kept in $ICDAS_RUN (default /tmp/icdas-run).
set -euo pipefail
cd "$(dirname "$0")"
ROOT=$PWD
RUN=${ICDAS_RUN:-/tmp/icdas-run}
SERVER=$ROOT/002_ICDAS3ServerService/src/bin/Debug
LOCAL=$ROOT/001_WelmeNo/src/bin/Debug
export MONO_IOMAP=all
mkdir -p "$RUN"

background() {   # name, command...: runs the command in the background, its pid in $RUN/name.pid
    local name=$1; shift
    "$@" >"$RUN/$name.log" 2>&1 &
    echo $! >"$RUN/$name.pid"
}
start_server() {
    (cd "$SERVER" && LD_PRELOAD=$ROOT/stubs/ptymodem/ptymodem.so mono-service -l:"$RUN/server.pid" ICDAS3ServerService.exe)
}
start_local() {   # in the foreground of xvfb-run, which keeps the display as long as 001 runs
    (cd "$LOCAL" && exec setsid xvfb-run -a mono-service --no-daemon -l:"$RUN/local.pid" WelmeNo.exe) >"$RUN/local.log" 2>&1 &
}
stop_one() {   # name: ends the process in $RUN/name.pid and waits for it
    local pid
    pid=$(cat "$RUN/$1.pid" 2>/dev/null) || return 0
    kill "$pid" 2>/dev/null || true
    for _ in $(seq 1 100); do ps -o stat= -p "$pid" | grep -qv Z || break; sleep 0.2; done
    kill -9 "$pid" 2>/dev/null || true
    rm -f "$RUN/$1.pid"
}

case "${1:-}" in
start)
    bash stubs/db.sh start
    mkdir -p 003_TalveNor/src/XMLData
    background site mono 003_TalveNor/src/bin/Xsp4Host.exe --address 127.0.0.1 --port 8080 --root 003_TalveNor/src
    background controller /usr/bin/python3 stubs/modbus_controller.py
    background terminal /usr/bin/python3 stubs/biometric_terminal.py
    background smtp /usr/bin/python3 -m aiosmtpd -n -l 127.0.0.1:2525 -c aiosmtpd.handlers.Mailbox "$RUN/mail"
    make -s -C stubs/ptymodem
    background modem /usr/bin/python3 stubs/gsm_modem.py --link "$SERVER/COM1" --store "$RUN/sms.jsonl"
    for link in XMLDATA XMLData; do   # the code names it both ways; a folder that 002 made when
        [ -L "$SERVER/$link" ] || rm -rf "${SERVER:?}/$link"   # started without the link (tests) goes
        ln -sfn "$ROOT/003_TalveNor/src/XMLData" "$SERVER/$link"
    done
    start_server
    start_local
    echo "started; logs and process ids in $RUN"
    ;;
restart)
    case "${2:-}" in server|local) ;; *) echo "usage: $0 restart server|local" >&2; exit 2 ;; esac
    exec 9>"$RUN/$2.restart.lock"; flock 9   # restarts that come together run one after another,
    stop_one "$2"; "start_$2" 9>&-           # each until the service it starts holds its pid file
    for _ in $(seq 1 150); do [ -s "$RUN/$2.pid" ] && break; sleep 0.2; done
    ;;
stop)
    for name in local server modem smtp terminal controller site; do stop_one "$name"; done
    bash stubs/db.sh stop
    ;;
*) echo "usage: $0 start|stop|restart server|local" >&2; exit 2 ;;
esac
