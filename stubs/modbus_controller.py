#!/usr/bin/python3
# Stand-in for an equipment controller (PLC) reached over Modbus TCP, as 001_WelmeNo polls it
# (001_WelmeNo/src/ModbusTCP/Master.vb).  Answers function 3 (read holding registers), 6 (write
# single register) and 16 (write multiple registers) for any unit id, from one in-memory map of
# registers 0..65535 (default 0); writes change the map.  A range past register 65535 gets
# exception 2, a bad count exception 3, any other function exception 1.  Every reply goes out in
# one send.  Several clients, several requests per connection.
#
# Settings (stdlib only; run with /usr/bin/python3 stubs/modbus_controller.py):
#     --port N     or env ICDAS_MODBUS_PORT   listen port on 127.0.0.1 (default 15020, 001's
#                                             app.config "Port", stored encrypted)
#     --map FILE   start values, JSON {"register": value, ...}; keys starting with "_" are
#                  comments (default stubs/modbus_controller.json, which documents its map)
#     --verbose    print a line per request
import argparse, json, os, socketserver, struct, sys, threading

HERE = os.path.dirname(os.path.abspath(__file__))
REGS = [0] * 65536
LOCK = threading.Lock()
VERBOSE = False


def load_map(path):
    with open(path) as f:
        data = json.load(f)
    for key, value in data.items():
        if not key.startswith('_'):
            REGS[int(key)] = int(value) & 0xFFFF   # negatives are stored as two's complement


def pdu_reply(fc, pdu):
    """Returns (reply PDU, log text) for one request PDU (after the function code)."""
    def exc(code, why):
        return bytes([fc | 0x80, code]), 'exception %d (%s)' % (code, why)
    if fc == 3:
        if len(pdu) != 4:
            return exc(3, 'length')
        start, count = struct.unpack('>HH', pdu)
        if not 1 <= count <= 125:
            return exc(3, 'count %d' % count)
        if start + count > 65536:
            return exc(2, 'range %d+%d' % (start, count))
        with LOCK:
            values = REGS[start:start + count]
        return (bytes([3, 2 * count]) + struct.pack('>%dH' % count, *values),
                'read %d x%d -> %s' % (start, count, values))
    if fc == 6:
        if len(pdu) != 4:
            return exc(3, 'length')
        addr, value = struct.unpack('>HH', pdu)
        with LOCK:
            REGS[addr] = value
        return bytes([6]) + pdu, 'write %d = %d' % (addr, value)
    if fc == 16:
        if len(pdu) < 5:
            return exc(3, 'length')
        start, count, nbytes = struct.unpack('>HHB', pdu[:5])
        if not 1 <= count <= 123 or nbytes != 2 * count or len(pdu) != 5 + nbytes:
            return exc(3, 'count %d bytes %d' % (count, nbytes))
        if start + count > 65536:
            return exc(2, 'range %d+%d' % (start, count))
        values = list(struct.unpack('>%dH' % count, pdu[5:]))
        with LOCK:
            REGS[start:start + count] = values
        return bytes([16]) + pdu[:4], 'write %d x%d = %s' % (start, count, values)
    return exc(1, 'function %d' % fc)


class Handler(socketserver.BaseRequestHandler):
    def read(self, n):
        buf = b''
        while len(buf) < n:
            chunk = self.request.recv(n - len(buf))
            if not chunk:
                return None
            buf += chunk
        return buf

    def handle(self):
        peer = '%s:%d' % self.client_address
        while True:
            header = self.read(7)
            if header is None:
                return
            tid, proto, length, unit = struct.unpack('>HHHB', header)
            body = self.read(length - 1) if length >= 2 else None
            if body is None or proto != 0:
                return                      # not Modbus TCP: drop the connection
            reply, text = pdu_reply(body[0], body[1:])
            self.request.sendall(struct.pack('>HHHB', tid, 0, len(reply) + 1, unit) + reply)
            if VERBOSE:
                print('%s tid=%d unit=%d fc=%d %s' % (peer, tid, unit, body[0], text), flush=True)


class Server(socketserver.ThreadingTCPServer):
    allow_reuse_address = True
    daemon_threads = True


def main():
    global VERBOSE
    ap = argparse.ArgumentParser(description='Modbus TCP controller stand-in')
    ap.add_argument('--port', type=int, default=int(os.environ.get('ICDAS_MODBUS_PORT', 15020)))
    ap.add_argument('--map', default=os.path.join(HERE, 'modbus_controller.json'))
    ap.add_argument('--verbose', action='store_true')
    args = ap.parse_args()
    VERBOSE = args.verbose
    load_map(args.map)
    with Server(('127.0.0.1', args.port), Handler) as server:
        print('modbus_controller: listening on 127.0.0.1:%d, map %s' % (args.port, args.map), flush=True)
        try:
            server.serve_forever()
        except KeyboardInterrupt:
            pass


if __name__ == '__main__':
    sys.exit(main())
