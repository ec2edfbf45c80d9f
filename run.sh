#!/bin/bash
# Starts (or stops) the whole system on this machine: the database, the site, the stand-ins for
# the devices and outside servers, the server service (002) and the local service (001).
#   bash run.sh start | stop        (build first: dotnet build ICDAS.slnx)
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
    ln -sfn "$ROOT/003_TalveNor/src/XMLData" "$SERVER/XMLDATA"      # the code names it both ways
    ln -sfn "$ROOT/003_TalveNor/src/XMLData" "$SERVER/XMLData"
    (cd "$SERVER" && LD_PRELOAD=$ROOT/stubs/ptymodem/ptymodem.so mono-service -l:"$RUN/server.pid" ICDAS3ServerService.exe)
    (cd "$LOCAL" && xvfb-run -a mono-service -l:"$RUN/local.pid" WelmeNo.exe >"$RUN/local.log" 2>&1 &)
    echo "started; logs and process ids in $RUN"
    ;;
stop)
    for name in local server modem smtp terminal controller site; do
        [ -f "$RUN/$name.pid" ] && kill "$(cat "$RUN/$name.pid")" 2>/dev/null || true
        rm -f "$RUN/$name.pid"
    done
    bash stubs/db.sh stop
    ;;
*) echo "usage: $0 start|stop" >&2; exit 2 ;;
esac
