#!/usr/bin/python3
# Stand-in for a biometric door-access terminal, as 001_WelmeNo talks to it: ASCII command lines
# over TCP, each "<command fields>,<checksum>,<newline>", the checksum being 001's GetCRCCheksum
# (modProjectRelatedFunction.vb) of the text up to and including the comma before it.  Each reply
# is one line sent in one send, "<fields>,<checksum>,\r\n" with the same checksum.
#     $1lj,0,NNN,   read up to NNN access records  -> $1lj,<n>#rec#rec...#<checksum>,
#                   rec = <record no>,<terminal>,<event>,<card no, 10 digits>,<HHMMSS>,<DDMMYY>
#                   (clsPollEquipment.Logs.vb splits on '#', takes records between the first and
#                   last '#', fields 3, 4 and 5 of each)
#     $1lB,1,NNN,   delete the records the last $1lj returned (with no read since the last
#                   delete: the NNN oldest)  -> $1lB,<n deleted>,<checksum>,
#     $1LK,1,hh,mm,ss,DD,MM,YY,dow,   set the clock; the offset to this host's clock is kept
#                   and stamps records added later
#     $1LG,11,card,name,   add a user      $1Lu,07,v,   display mode      $1Lu,11,text,   display
#     $1Lo,1,00,text,      banner
#   set commands answer "<command>,OK,<checksum>,"; a bad checksum or an unknown command
#   answers "<command>,ER,<checksum>," and changes nothing.
# Extras for tests (not sent by 001): "SWIPE <card>" adds a record at the terminal's clock;
# "STATE" answers the whole state as one JSON line.
#
# Settings (stdlib only; run with /usr/bin/python3 stubs/biometric_terminal.py):
#     --port N      or env ICDAS_BIOMETRIC_PORT   listen port on 127.0.0.1 (default 15021,
#                                                 001's appSetting BiometricPort)
#     --state FILE  start state, JSON {"users": {card: name}, "records": [{"card", "time":
#                   "YYYY-MM-DD HH:MM:SS"}], "banner", "display"} (default
#                   stubs/biometric_terminal.json)
#     --verbose     print a line per command
import argparse, datetime, json, os, socketserver, sys, threading

HERE = os.path.dirname(os.path.abspath(__file__))
LOCK = threading.Lock()
STATE = {'users': {}, 'records': [], 'banner': '', 'display': '', 'display_mode': '',
         'clock_offset_seconds': 0.0, 'next_no': 1}
LAST_READ = None        # record numbers the last $1lj returned, None once deleted
VERBOSE = False


def checksum(text):
    """001's GetCRCCheksum: XOR of the ASCII codes of all characters; upper-case hex."""
    value = 0
    for b in text.encode('ascii', 'replace'):
        value ^= b
    return '%X' % value


def line(text):
    return (text + checksum(text) + ',\r\n').encode('ascii', 'replace')


def terminal_now():
    return datetime.datetime.now() + datetime.timedelta(seconds=STATE['clock_offset_seconds'])


def add_record(card, when):
    STATE['records'].append({'no': STATE['next_no'], 'card': card, 'time': when})
    STATE['next_no'] += 1


def answer(cmd, fields):
    """Acts on one checked command; returns the reply text without its checksum."""
    global LAST_READ
    if cmd == '$1lj':
        limit = int(fields[2]) if len(fields) > 2 and fields[2].isdigit() else 10
        recs = STATE['records'][:limit]
        LAST_READ = [r['no'] for r in recs]
        text = '$1lj,%d' % len(recs)
        for r in recs:
            t = r['time']
            text += '#%04d,1,0,%s,%s,%s' % (r['no'], r['card'].zfill(10), t.strftime('%H%M%S'),
                                          t.strftime('%d%m%y'))
        return text + '#'
    if cmd == '$1lB':
        limit = int(fields[2]) if len(fields) > 2 and fields[2].isdigit() else 10
        gone = set(LAST_READ if LAST_READ is not None else [r['no'] for r in STATE['records'][:limit]])
        before = len(STATE['records'])
        STATE['records'] = [r for r in STATE['records'] if r['no'] not in gone]
        LAST_READ = None
        return '$1lB,%d,' % (before - len(STATE['records']))
    if cmd == '$1LK' and len(fields) >= 8:
        h, mi, s, d, mo, y = (int(f) for f in fields[2:8])
        wanted = datetime.datetime(2000 + y, mo, d, h, mi, s)
        STATE['clock_offset_seconds'] = (wanted - datetime.datetime.now()).total_seconds()
        return '$1LK,OK,'
    if cmd == '$1LG' and len(fields) >= 4:
        STATE['users'][fields[2]] = ','.join(fields[3:])
        return '$1LG,OK,'
    if cmd == '$1Lu' and len(fields) >= 3 and fields[1] == '07':
        STATE['display_mode'] = fields[2]
        return '$1Lu,OK,'
    if cmd == '$1Lu' and len(fields) >= 3:
        STATE['display'] = ','.join(fields[2:])
        return '$1Lu,OK,'
    if cmd == '$1Lo' and len(fields) >= 4:
        STATE['banner'] = ','.join(fields[3:])
        return '$1Lo,OK,'
    return None


def handle_line(text):
    """Returns the reply bytes for one received line (without its newline), or None."""
    if text.startswith('SWIPE '):
        with LOCK:
            add_record(text[6:].strip(), terminal_now().replace(microsecond=0))
        return b'OK\r\n'
    if text == 'STATE':
        with LOCK:
            state = dict(STATE, records=[dict(r, time=r['time'].strftime('%Y-%m-%d %H:%M:%S'))
                                         for r in STATE['records']],
                         terminal_time=terminal_now().strftime('%Y-%m-%d %H:%M:%S'))
        return (json.dumps(state) + '\r\n').encode()
    cmd = text.split(',', 1)[0]
    body, _, given = text[:-1].rpartition(',') if text.endswith(',') else ('', '', '')
    body += ','
    try:
        with LOCK:
            reply = answer(cmd, body[:-1].split(',')) if given.upper() == checksum(body) else None
    except ValueError:
        reply = None
    return line(reply if reply is not None else cmd + ',ER,')


class Handler(socketserver.BaseRequestHandler):
    def handle(self):
        buf = b''
        while True:
            chunk = self.request.recv(4096)
            if not chunk:
                return
            buf += chunk
            while b'\n' in buf:
                raw, buf = buf.split(b'\n', 1)
                text = raw.decode('ascii', 'replace').rstrip('\r')
                if not text:
                    continue
                reply = handle_line(text)
                self.request.sendall(reply)
                if VERBOSE:
                    print('%s:%d %r -> %r' % (self.client_address + (text, reply)), flush=True)


class Server(socketserver.ThreadingTCPServer):
    allow_reuse_address = True
    daemon_threads = True


def load_state(path):
    with open(path) as f:
        data = json.load(f)
    STATE['users'] = {str(k): str(v) for k, v in data.get('users', {}).items()}
    STATE['banner'] = data.get('banner', '')
    STATE['display'] = data.get('display', '')
    for r in data.get('records', []):
        add_record(str(r['card']), datetime.datetime.strptime(r['time'], '%Y-%m-%d %H:%M:%S'))


def main():
    global VERBOSE
    ap = argparse.ArgumentParser(description='biometric door terminal stand-in')
    ap.add_argument('--port', type=int, default=int(os.environ.get('ICDAS_BIOMETRIC_PORT', 15021)))
    ap.add_argument('--state', default=os.path.join(HERE, 'biometric_terminal.json'))
    ap.add_argument('--verbose', action='store_true')
    args = ap.parse_args()
    VERBOSE = args.verbose
    load_state(args.state)
    with Server(('127.0.0.1', args.port), Handler) as server:
        print('biometric_terminal: listening on 127.0.0.1:%d, state %s' % (args.port, args.state), flush=True)
        try:
            server.serve_forever()
        except KeyboardInterrupt:
            pass


if __name__ == '__main__':
    sys.exit(main())
