#!/usr/bin/python3
# Stand-in for the GSM modem on a serial port that 002_ICDAS3ServerService sends SMS through
# (clsSMS.vb, text-mode AT commands).  Opens a pseudo-terminal and puts a symlink to it where
# the program looks for its port: Mono's SerialPort opens the port name as a path, so the port
# "COM1" is the file COM1 in the program's current directory.  Mono also needs
# stubs/ptymodem/ptymodem.so preloaded to open a pty as a serial port (see ptymodem.c).
# Answers AT, ATE0/ATE1 (echo, on by default as on a real modem), ATZ, AT+CMGF=1 / AT+CMGF?,
# AT+CMGS="number" (prompt "> ", then the text up to Ctrl-Z gives "+CMGS: <ref>" and OK; Esc
# cancels); AT+CMGS before AT+CMGF=1 gives "+CMS ERROR: 304", anything else ERROR.
# Each message taken is appended as one JSON line {"time", "ref", "number", "text"} to the store.
#
# Settings (stdlib only; run with /usr/bin/python3 stubs/gsm_modem.py):
#     --link PATH   or env ICDAS_MODEM_LINK    symlink made to the pty (default ./COM1);
#                                            replaced if it is a symlink, removed at exit
#     --store FILE  or env ICDAS_MODEM_STORE   JSON-lines file of messages taken
#                                            (default /tmp/icdas-modem-sms.jsonl)
#     --verbose     print each command and answer
# Prints "gsm_modem ready LINK -> PTY" once the link is in place.
import argparse, datetime, json, os, select, signal, sys, tty

CTRL_Z, ESC = '\x1a', '\x1b'


class Modem:
    def __init__(self, fd, store, verbose):
        self.fd, self.store, self.verbose = fd, store, verbose
        self.echo, self.text_mode = True, False
        self.line, self.number, self.body = '', None, None   # body is not None while taking text
        self.ref = 0

    def send(self, s):
        os.write(self.fd, s.encode('latin-1', 'replace'))

    def answer(self, s):
        if self.verbose:
            print('  <- %r' % s, flush=True)
        self.send('\r\n' + s + '\r\n')

    def feed(self, data):
        for ch in data:
            if self.body is not None:
                self.take_text(ch)
            elif ch == '\r':
                if self.echo:
                    self.send(ch)
                self.command(self.line.strip())
                self.line = ''
            elif ch == '\n':
                continue
            else:
                if self.echo:
                    self.send(ch)
                self.line += ch

    def take_text(self, ch):
        if ch == CTRL_Z:
            self.ref = (self.ref + 1) % 256
            with open(self.store, 'a') as f:
                f.write(json.dumps({'time': datetime.datetime.now().isoformat(timespec='seconds'),
                                    'ref': self.ref, 'number': self.number, 'text': self.body}) + '\n')
            if self.verbose:
                print('message to %s: %r' % (self.number, self.body), flush=True)
            self.body = None
            self.answer('+CMGS: %d' % self.ref)
            self.answer('OK')
        elif ch == ESC:
            self.body = None
            self.answer('OK')
        elif ch == '\r':
            if self.echo:
                self.send(ch)
            self.body += '\n'
            self.send('\r\n> ')
        else:
            if self.echo:
                self.send(ch)
            self.body += ch

    def command(self, line):
        if self.verbose:
            print('-> %r' % line, flush=True)
        cmd = line.upper()
        if cmd == '':
            return
        if cmd in ('AT', 'ATZ', 'ATE0', 'ATE1'):
            if cmd == 'ATZ':
                self.echo, self.text_mode = True, False
            elif cmd != 'AT':
                self.echo = cmd == 'ATE1'
            self.answer('OK')
        elif cmd == 'AT+CMGF=1':
            self.text_mode = True
            self.answer('OK')
        elif cmd == 'AT+CMGF?':
            self.answer('+CMGF: %d' % self.text_mode)
            self.answer('OK')
        elif cmd.startswith('AT+CMGS='):
            number = line[len('AT+CMGS='):].split(',')[0].strip().strip('"')
            if not self.text_mode:
                self.answer('+CMS ERROR: 304')
            elif not number:
                self.answer('ERROR')
            else:
                self.number, self.body = number, ''
                if self.verbose:
                    print('  <- prompt', flush=True)
                self.send('\r\n> ')
        else:
            self.answer('ERROR')


def main():
    ap = argparse.ArgumentParser(description='GSM modem stand-in on a pseudo-terminal')
    ap.add_argument('--link', default=os.environ.get('ICDAS_MODEM_LINK', 'COM1'))
    ap.add_argument('--store', default=os.environ.get('ICDAS_MODEM_STORE', '/tmp/icdas-modem-sms.jsonl'))
    ap.add_argument('--verbose', action='store_true')
    args = ap.parse_args()
    link, store = os.path.abspath(args.link), os.path.abspath(args.store)

    master, slave = os.openpty()
    tty.setraw(slave)            # no echo or line editing by the pty itself
    # The slave stays open here too, so the master does not read EIO between the program's
    # opens and closes of the port.
    if os.path.islink(link):
        os.unlink(link)
    os.symlink(os.ttyname(slave), link)

    def stop(*_):
        if os.path.islink(link) and os.readlink(link) == os.ttyname(slave):
            os.unlink(link)
        sys.exit(0)
    signal.signal(signal.SIGTERM, stop)
    signal.signal(signal.SIGINT, stop)

    print('gsm_modem ready %s -> %s' % (link, os.ttyname(slave)), flush=True)
    modem = Modem(master, store, args.verbose)
    while True:
        select.select([master], [], [])
        try:
            data = os.read(master, 4096)
        except OSError:
            continue
        modem.feed(data.decode('latin-1'))


if __name__ == '__main__':
    main()
