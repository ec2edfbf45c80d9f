#!/usr/bin/python3
# Stand-in for Microsoft SQL Server: a small TDS 7.4 server over TCP (no TLS,
# SQL logins only) that hands every request on to MariaDB.  Batches and
# sp_executesql text are translated from T-SQL as far as the programs need
# (see translate()); stored procedure RPCs become CALLs.  BACKUP DATABASE and
# RESTORE DATABASE ... TO/FROM DISK are done here with MariaDB's dump and client
# tools (mariadb-dump, mariadb), and a T-SQL procedure around them (Restore.sql)
# is kept and run here, statement by statement.
#
# Run with Debian's python (it has python3-pymysql):
#     /usr/bin/python3 stubs/sqlserver_standin.py
# Settings are read from section [standin] of stubs/sqlserver_standin.ini, or
# of the file named by the environment variable ICDAS_STANDIN_INI:
#     listen_host, listen_port          where the TDS server listens
#     login_user, login_password        the only SQL login accepted
#     mariadb_unix_socket, mariadb_user, mariadb_password   MariaDB to use
#     log_sql                           1 = log every statement sent to MariaDB
import configparser, datetime, decimal, itertools, logging, os, re, socketserver, struct, subprocess
import pymysql
from pymysql.constants import CLIENT, FIELD_TYPE as FT

log = logging.getLogger('standin')

DEFAULTS = {
    'listen_host': '127.0.0.1', 'listen_port': '14330',
    'login_user': 'icdas', 'login_password': 'Icdas#3',
    'mariadb_unix_socket': '/tmp/icdas-mariadb/mariadb.sock',
    'mariadb_user': 'root', 'mariadb_password': '', 'log_sql': '0',
}

def load_settings():
    path = os.environ.get('ICDAS_STANDIN_INI') or os.path.join(
        os.path.dirname(os.path.abspath(__file__)), 'sqlserver_standin.ini')
    cp = configparser.ConfigParser(interpolation=None)
    cp.read_dict({'standin': DEFAULTS})
    cp.read(path)
    return cp['standin']

# ---------------------------------------------------------------- TDS basics
PRELOGIN, LOGIN7, BATCH, RPC, ATTENTION, TRANSACTION, REPLY = 0x12, 0x10, 0x01, 0x03, 0x06, 0x0E, 0x04
DONE, DONEPROC, DONEINPROC = 0xFD, 0xFE, 0xFF
DONE_MORE, DONE_ERROR, DONE_COUNT, DONE_ATTN = 0x01, 0x02, 0x10, 0x20
CURCMD = {'SELECT': 0xC1, 'INSERT': 0xC3, 'DELETE': 0xC4, 'UPDATE': 0xC5, 'REPLACE': 0xC3}
COLLATION = bytes.fromhex('0904d00034')          # SQL_Latin1_General_CP1_CI_AS
SERVER_NAME = 'STANDIN'
PROC_IDS = {10: 'sp_executesql'}

# data types
INTN, BITN, FLTN, DATETIMN, DECIMALN, NUMERICN, DATEN, DATETIME2N = 0x26, 0x68, 0x6D, 0x6F, 0x6A, 0x6C, 0x28, 0x2A
NVARCHAR, NCHAR, BIGVARCHR, BIGCHAR, BIGVARBIN, BIGBINARY = 0xE7, 0xEF, 0xA7, 0xAF, 0xA5, 0xAD
USHORT_LEN = (NVARCHAR, NCHAR, BIGVARCHR, BIGCHAR, BIGVARBIN, BIGBINARY)
PLP_NULL = 0xFFFFFFFFFFFFFFFF
DT1900 = datetime.datetime(1900, 1, 1)
TICKS_PER_DAY = 300 * 86400
DEC = decimal.Context(prec=100)

def b_varchar(s): return bytes([len(s.encode('utf-16-le')) // 2]) + s.encode('utf-16-le')
def us_varchar(s): return struct.pack('<H', len(s.encode('utf-16-le')) // 2) + s.encode('utf-16-le')
def b_varbyte(b): return bytes([len(b)]) + b

def envchange(kind, new, old):
    body = bytes([kind]) + new + old
    return b'\xe3' + struct.pack('<H', len(body)) + body

def error_token(number, message, cls=16, state=1, proc=''):
    body = (struct.pack('<iBB', number, state, cls) + us_varchar(message[:4000])
            + b_varchar(SERVER_NAME) + b_varchar(proc[:128]) + struct.pack('<i', 1))
    return b'\xaa' + struct.pack('<H', len(body)) + body

def dec_size(prec):
    return 5 if prec <= 9 else 9 if prec <= 19 else 13 if prec <= 28 else 17

# value conversions used when encoding a value into a given TDS type
def to_str(v):
    if isinstance(v, str):
        return v
    if isinstance(v, (bytes, bytearray)):
        return bytes(v).decode('utf-8', 'replace')
    if isinstance(v, datetime.datetime):
        return v.isoformat(' ')
    if isinstance(v, decimal.Decimal):
        return format(v, 'f')
    return str(v)

def to_bytes(v):
    return bytes(v) if isinstance(v, (bytes, bytearray)) else to_str(v).encode('utf-8')

def to_bool(v):
    if isinstance(v, (bytes, bytearray)):
        return any(v)
    if isinstance(v, str):
        return v.strip().lower() not in ('', '0', 'false')
    return bool(v)

def to_datetime(v):
    if isinstance(v, datetime.datetime):
        return v
    if isinstance(v, datetime.date):
        return datetime.datetime.combine(v, datetime.time())
    if isinstance(v, (str, bytes)):
        try:
            return datetime.datetime.fromisoformat(to_str(v).strip().replace('/', '-'))
        except ValueError:
            return None                    # e.g. MariaDB's zero date
    return None

class TdsType:
    """One TDS data type (as in COLMETADATA / RPC parameters / RETURNVALUE)."""

    def __init__(self, code, size=0, prec=0, scale=0):
        self.code, self.size, self.prec, self.scale = code, size, prec, scale

    def info(self):
        c = self.code
        if c == NVARCHAR:
            return bytes([c]) + struct.pack('<H', self.size) + COLLATION
        if c == BIGVARBIN:
            return bytes([c]) + struct.pack('<H', self.size)
        if c in (DECIMALN, NUMERICN):
            return bytes([c, self.size, self.prec, self.scale])
        return bytes([c, self.size])

    def encode(self, v):
        c = self.code
        if c in (NVARCHAR, BIGVARBIN):
            data = None if v is None else to_str(v).encode('utf-16-le') if c == NVARCHAR else to_bytes(v)
            if self.size == 0xFFFF:                      # (max): PLP, one chunk
                if data is None:
                    return struct.pack('<Q', PLP_NULL)
                chunk = struct.pack('<I', len(data)) + data if data else b''
                return struct.pack('<Q', len(data)) + chunk + b'\0\0\0\0'
            if data is None:
                return b'\xff\xff'
            data = data[:self.size]
            return struct.pack('<H', len(data)) + data
        if c == DATETIMN:
            v = to_datetime(v)
        if v is None:
            return b'\x00'
        if c == INTN:
            return bytes([self.size]) + int(v).to_bytes(self.size, 'little', signed=True)
        if c == BITN:
            return b'\x01' + bytes([to_bool(v)])
        if c == FLTN:
            return bytes([self.size]) + struct.pack('<d' if self.size == 8 else '<f', float(v))
        if c == DATETIMN:
            delta = v - DT1900
            days, ticks = delta.days, round((delta.seconds + delta.microseconds / 1e6) * 300)
            if ticks >= TICKS_PER_DAY:
                days, ticks = days + 1, ticks - TICKS_PER_DAY
            return b'\x08' + struct.pack('<iI', days, ticks)
        if c in (DECIMALN, NUMERICN):
            d = v if isinstance(v, decimal.Decimal) else decimal.Decimal(to_str(v) if not isinstance(v, int) else v)
            mag = int(abs(d).scaleb(self.scale, DEC).to_integral_value(decimal.ROUND_HALF_UP, DEC))
            size = dec_size(self.prec) - 1
            if mag >= 1 << (8 * size):
                size = 16
            return bytes([size + 1, 0 if d < 0 else 1]) + mag.to_bytes(size, 'little')
        raise ValueError(f'cannot send type 0x{c:02X}')

def out_type(t):
    """The type to answer an OUTPUT parameter with: the caller's, or the closest one we can send."""
    c = t.code
    if c in (INTN, BITN, FLTN, DECIMALN, NUMERICN, NVARCHAR, BIGVARBIN):
        return t
    if c in (DATETIMN, DATEN, DATETIME2N):
        return TdsType(DATETIMN, 8)
    if c == BIGBINARY:
        return TdsType(BIGVARBIN, t.size)
    if c in (BIGVARCHR, BIGCHAR, NCHAR):
        return TdsType(NVARCHAR, t.size if t.size == 0xFFFF or c == NCHAR else min(8000, 2 * t.size))
    return TdsType(NVARCHAR, 0xFFFF)

def column_type(f):
    """TDS type for a MariaDB result column (pymysql field descriptor)."""
    t, unsigned = f.type_code, f.flags & 32
    if f.length == 1 and t in (FT.TINY, FT.BIT):
        return TdsType(BITN, 1)
    if t in (FT.TINY, FT.SHORT, FT.INT24, FT.YEAR) or (t == FT.LONG and not unsigned):
        return TdsType(INTN, 4)
    if t in (FT.LONG, FT.LONGLONG):
        return TdsType(INTN, 8)
    if t in (FT.FLOAT, FT.DOUBLE):
        return TdsType(FLTN, 8)
    if t in (FT.DECIMAL, FT.NEWDECIMAL):
        prec = max(1, f.length - (1 if f.scale else 0) - (0 if unsigned else 1))
        if prec > 38:                       # wider than SQL Server allows (e.g. a user variable)
            return TdsType(FLTN, 8)
        return TdsType(DECIMALN, dec_size(prec), prec, min(f.scale, prec))
    if t in (FT.DATE, FT.DATETIME, FT.TIMESTAMP, FT.NEWDATE):
        return TdsType(DATETIMN, 8)
    if f.charsetnr == 63 and t not in (FT.TIME, FT.NULL):
        return TdsType(BIGVARBIN, max(1, f.length) if f.length <= 8000 else 0xFFFF)
    # utf8mb4 text: at most 4 bytes per character, so length bytes <= 8000 fits NVARCHAR(4000)
    return TdsType(NVARCHAR, 8000 if f.length <= 8000 else 0xFFFF)

class Reader:
    def __init__(self, data, pos=0):
        self.data, self.pos = data, pos

    def take(self, n):
        if self.pos + n > len(self.data):
            raise ValueError('request is shorter than it says')
        self.pos += n
        return self.data[self.pos - n:self.pos]

    def u8(self): return self.take(1)[0]
    def u16(self): return struct.unpack('<H', self.take(2))[0]
    def u32(self): return struct.unpack('<I', self.take(4))[0]
    def more(self): return self.pos < len(self.data)
    def b_varchar(self): return self.take(2 * self.u8()).decode('utf-16-le')

    def skip_all_headers(self):
        self.pos += struct.unpack_from('<I', self.data, self.pos)[0]
        return self

    def plp(self):
        if struct.unpack('<Q', self.take(8))[0] == PLP_NULL:
            return None
        chunks = []
        while True:
            n = self.u32()
            if n == 0:
                return b''.join(chunks)
            chunks.append(self.take(n))

    def param(self):
        """TYPE_INFO and value of one RPC parameter -> (TdsType, Python value)."""
        t = TdsType(self.u8())
        c = t.code
        if c in (INTN, BITN, FLTN, DATETIMN):
            t.size = self.u8()
        elif c in (DECIMALN, NUMERICN):
            t.size, t.prec, t.scale = self.u8(), self.u8(), self.u8()
        elif c in USHORT_LEN:
            t.size = self.u16()
            if c not in (BIGVARBIN, BIGBINARY):
                self.take(5)                              # collation
        elif c == DATETIME2N:
            t.scale = self.u8()
        elif c == 0xF1:                                   # XML (SqlDbType.Xml): UTF-16 text
            if self.u8():                                 # schema present: database, owner, collection
                self.b_varchar(), self.b_varchar(), self.take(2 * self.u16())
            raw = self.plp()
            return t, None if raw is None else raw.decode('utf-16-le').lstrip('\ufeff')
        elif c != DATEN:
            raise ValueError(f'parameter type 0x{c:02X} is not supported by the stand-in')
        if c in USHORT_LEN:
            if t.size == 0xFFFF:
                raw = self.plp()
            else:
                n = self.u16()
                raw = None if n == 0xFFFF else self.take(n)
            if raw is None or c in (BIGVARBIN, BIGBINARY):
                return t, raw
            return t, raw.decode('utf-16-le' if c in (NVARCHAR, NCHAR) else 'cp1252')
        raw = self.take(self.u8())
        if not raw:
            return t, None
        if c == INTN:
            return t, int.from_bytes(raw, 'little', signed=True)
        if c == BITN:
            return t, raw[0] != 0
        if c == FLTN:
            return t, struct.unpack('<f' if len(raw) == 4 else '<d', raw)[0]
        if c == DATETIMN:
            days, ticks = struct.unpack('<iI', raw)
            return t, DT1900 + datetime.timedelta(days=days, microseconds=round(ticks * 10000 / 3))
        if c in (DECIMALN, NUMERICN):
            mag = decimal.Decimal(int.from_bytes(raw[1:], 'little')).scaleb(-t.scale, DEC)
            return t, mag if raw[0] else -mag
        days = datetime.timedelta(days=int.from_bytes(raw[-3:], 'little'))
        if c == DATEN:
            return t, datetime.date(1, 1, 1) + days
        units = int.from_bytes(raw[:-3], 'little')          # DATETIME2N: time in 10**-scale s
        return t, datetime.datetime(1, 1, 1) + days + datetime.timedelta(microseconds=units * 10 ** 6 // 10 ** t.scale)

def sql_literal(v):
    """A Python value as a MariaDB literal (session runs with NO_BACKSLASH_ESCAPES)."""
    if v is None:
        return 'NULL'
    if isinstance(v, bool):
        return '1' if v else '0'
    if isinstance(v, (int, float)):
        return repr(v)
    if isinstance(v, decimal.Decimal):
        return format(v, 'f')
    if isinstance(v, (bytes, bytearray)):
        return "X'" + bytes(v).hex() + "'"
    if isinstance(v, (datetime.date, datetime.time)):
        v = v.isoformat(' ') if isinstance(v, datetime.datetime) else v.isoformat()
    return "'" + str(v).replace("'", "''") + "'"

def quote_ident(name):
    return '`' + name.replace('`', '``') + '`'

# ------------------------------------------------------- T-SQL translation
TOKEN_RE = re.compile(r"""(?P<ws>\s+)|(?P<comment>--[^\n]*|/\*.*?\*/)|(?P<str>[Nn]?'(?:[^']|'')*')
  |(?P<br>\[(?:[^\]]|\]\])*\])|(?P<q>`(?:[^`]|``)*`)|(?P<dq>"(?:[^"]|"")*")
  |(?P<num>0[xX][0-9A-Fa-f]*|(?:\d+\.?\d*|\.\d+)(?:[eE][-+]?\d+)?)|(?P<word>[@#]*[^\W\d][\w@#$]*)|(?P<op>.)""",
                      re.S | re.X)
SKIP = ('ws', 'comment')
DATE_UNITS = {'YY': 'YEAR', 'YYYY': 'YEAR', 'QQ': 'QUARTER', 'Q': 'QUARTER', 'MM': 'MONTH', 'M': 'MONTH',
              'DAYOFYEAR': 'DAY', 'DY': 'DAY', 'Y': 'DAY', 'DD': 'DAY', 'D': 'DAY', 'WK': 'WEEK', 'WW': 'WEEK',
              'HH': 'HOUR', 'MI': 'MINUTE', 'N': 'MINUTE', 'SS': 'SECOND', 'S': 'SECOND'}
# T-SQL functions that are only renamed (name(args) -> NEW(args))
RENAMED_FUNCTIONS = {'GETDATE': 'NOW', 'GETUTCDATE': 'UTC_TIMESTAMP', 'ISNULL': 'IFNULL',
                     'LEN': 'CHAR_LENGTH', 'SCOPE_IDENTITY': 'LAST_INSERT_ID'}

def date_unit(arg):
    u = arg.strip().strip('`').upper()
    return DATE_UNITS.get(u, u)

# T-SQL functions rewritten from their translated argument texts
REWRITTEN_FUNCTIONS = {
    'DATEDIFF': lambda a: f'TIMESTAMPDIFF({date_unit(a[0])}, {a[1]}, {a[2]})',
    'DATEADD': lambda a: f'DATE_ADD({a[2]}, INTERVAL ({a[1]}) {date_unit(a[0])})',
}

def tokenize(sql):
    """Split T-SQL into (kind, text) tokens; [name] and "name" become `name`, N'..' becomes '..'."""
    toks = []
    for m in TOKEN_RE.finditer(sql):
        kind, text = m.lastgroup, m.group()
        if kind == 'str' and text[0] in 'Nn':
            text = text[1:]
        elif kind == 'br':
            kind, text = 'q', quote_ident(text[1:-1].replace(']]', ']'))
        elif kind == 'dq':
            kind, text = 'q', quote_ident(text[1:-1].replace('""', '"'))
        toks.append((kind, text))
    return toks

def is_name(tok):
    return tok[0] in ('word', 'q')

def name_of(tok):
    return tok[1][1:-1].replace('``', '`') if tok[0] == 'q' else tok[1]

def next_sig(toks, i):
    while i < len(toks) and toks[i][0] in SKIP:
        i += 1
    return i

def render(toks):
    return ''.join(t[1] for t in toks).strip()

def read_chain(toks, i):
    """Dotted name starting at toks[i] -> (parts without 'dbo' and empty parts, index after it)."""
    parts = [toks[i]]
    while i + 2 < len(toks) and toks[i + 1] == ('op', '.'):
        if is_name(toks[i + 2]):
            parts.append(toks[i + 2])
            i += 2
        elif toks[i + 2] == ('op', '.'):            # db..table
            parts.append(None)
            i += 1
        else:
            break
    kept = [p for n, p in enumerate(parts) if p and not (n < len(parts) - 1 and name_of(p).lower() == 'dbo')]
    return kept, i + 1

def split_args(toks):
    """Split tokens at top-level commas."""
    args, cur, depth = [], [], 0
    for t in toks:
        if t == ('op', ',') and depth == 0:
            args.append(cur)
            cur = []
            continue
        depth += (t == ('op', '(')) - (t == ('op', ')'))
        cur.append(t)
    return args + [cur]

def matching_paren(toks, i):
    depth = 0
    for j in range(i, len(toks)):
        depth += (toks[j] == ('op', '(')) - (toks[j] == ('op', ')'))
        if depth == 0:
            return j
    raise ValueError('unbalanced parentheses')

def top_to_limit(toks):
    """SELECT [DISTINCT] TOP n ... -> SELECT [DISTINCT] ... LIMIT n (at the end of its parenthesis level)."""
    toks = list(toks)
    for i in range(len(toks)):
        if not (i < len(toks) and toks[i][0] == 'word' and toks[i][1].upper() == 'SELECT'):
            continue
        j = next_sig(toks, i + 1)
        if j < len(toks) and toks[j][1].upper() in ('DISTINCT', 'ALL'):
            j = next_sig(toks, j + 1)
        if not (j < len(toks) and toks[j][1].upper() == 'TOP'):
            continue
        k = next_sig(toks, j + 1)
        if k < len(toks) and toks[k] == ('op', '('):
            end = matching_paren(toks, k)
            count = render(toks[k + 1:end])
        else:
            end, count = k, toks[k][1]
        depth, e = 0, len(toks)
        for m in range(end + 1, len(toks)):
            depth += (toks[m] == ('op', '(')) - (toks[m] == ('op', ')'))
            if depth < 0:
                e = m
                break
        while e > end + 1 and toks[e - 1][0] in SKIP:
            e -= 1
        toks = toks[:j] + toks[end + 1:e] + [('ws', ' '), ('raw', 'LIMIT ' + count)] + toks[e:]
    return toks

def rewrite(toks):
    """Rewrite names and functions of one T-SQL statement (token list) into MariaDB text."""
    toks = top_to_limit(toks)
    out, i = [], 0
    while i < len(toks):
        tok = toks[i]
        fname = tok[1].upper() if tok[0] == 'word' else None
        k = next_sig(toks, i + 1)
        if fname in RENAMED_FUNCTIONS or fname in REWRITTEN_FUNCTIONS:
            if k < len(toks) and toks[k] == ('op', '('):
                end = matching_paren(toks, k)
                args = [rewrite(a) for a in split_args(toks[k + 1:end])]
                if fname in RENAMED_FUNCTIONS:
                    text = RENAMED_FUNCTIONS[fname] + '(' + ', '.join(a for a in args if a) + ')'
                else:
                    text = REWRITTEN_FUNCTIONS[fname](args)
                out.append(('raw', text))
                i = end + 1
                continue
        if is_name(tok):
            parts, i = read_chain(toks, i)
            out.append(('raw', '.'.join(p[1] for p in parts)))
            continue
        out.append(tok)
        i += 1
    return render(out)

def translate_exec(toks, proc_params):
    """EXEC[UTE] [db.][dbo.]P arg, @name = arg, ... -> CALL P(args in the procedure's order)."""
    i = next_sig(toks, next_sig(toks, 0) + 1)
    parts, i = read_chain(toks, i)
    rest = toks[i:]
    args = split_args(rest) if any(t[0] not in SKIP for t in rest) else []
    positional, named = [], {}
    for a in args:
        s = [t for t in a if t[0] not in SKIP]
        if len(s) > 2 and s[0][1].startswith('@') and s[1] == ('op', '='):
            named[s[0][1][1:].lower()] = rewrite(a[a.index(s[1]) + 1:])
        else:
            positional.append(rewrite(a))
    db = name_of(parts[-2]) if len(parts) > 1 else None
    values = positional
    params = proc_params(db, name_of(parts[-1]))
    if params:
        values = []
        for n, (pname, mode) in enumerate(params):
            v = positional[n] if n < len(positional) else named.get(pname.lower(), 'NULL')
            values.append(v if mode == 'IN' else f'@__out{n + 1}')   # OUT needs a variable
    target = '.'.join(quote_ident(name_of(p)) for p in parts[-2:])
    return f"CALL {target}({', '.join(values)})"

# Procedures MariaDB can't hold (T-SQL around BACKUP/RESTORE DATABASE), kept and run here:
# lower-case name -> (parameter names, body text).
KEPT = {}
CREATE_PROC_RE = re.compile(r"^\s*CREATE\s+PROC(?:EDURE)?\s+(?:\[?dbo\]?\.)?\[?(\w+)\]?(.*?)\bAS\b(.*)$", re.I | re.S)
DROP_IF_RE = re.compile(r"^\s*IF\s+OBJECT_ID\s*\(\s*N?'[^']*'\s*\)\s+IS\s+NOT\s+NULL\s+DROP\s+PROC(?:EDURE)?\s+(?:\[?dbo\]?\.)?\[?(\w+)\]?\s*$", re.I)

def literal_value(toks):
    """The value of a literal argument: 'text', a number or NULL."""
    s = [t for t in toks if t[0] not in SKIP]
    if len(s) == 1 and s[0][0] == 'str':
        return s[0][1][1:-1].replace("''", "'")
    if len(s) == 1 and s[0][0] == 'word' and s[0][1].upper() == 'NULL':
        return None
    return render(s)

def device_statement(sig):
    """BACKUP DATABASE db TO DISK = path / RESTORE DATABASE db FROM DISK = path [WITH ...]
    -> ('DEVICE', verb, database token, path token); names and paths may be @variables."""
    words = [t[1].upper() for t in sig]
    at = words.index('DISK')
    return ('DEVICE', words[0], sig[2], sig[at + 2])

def translate(sql, proc_params):
    """T-SQL batch text -> list of MariaDB statements (tuples for what is run here).

    proc_params(db or None, name) gives [(parameter name, mode)] of a procedure.
    """
    m = CREATE_PROC_RE.match(sql)
    if m and re.search(r"\b(BACKUP|RESTORE)\s+DATABASE\b", m.group(3), re.I):
        return [('KEEP', m.group(1).lower(), re.findall(r"@(\w+)", m.group(2)), m.group(3))]
    m = DROP_IF_RE.match(sql)
    if m:
        KEPT.pop(m.group(1).lower(), None)
        return ['DROP PROCEDURE IF EXISTS ' + quote_ident(m.group(1))]
    statements, cur = [], []
    for tok in tokenize(sql) + [('op', ';')]:
        if tok != ('op', ';'):
            cur.append(tok)
            continue
        sig = [t for t in cur if t[0] not in SKIP]
        words = [t[1].upper() for t in sig]
        if not sig:
            pass
        elif words[0] in ('EXEC', 'EXECUTE') and len(sig) > 1 and is_name(sig[1]) \
                and name_of(read_chain(sig, 1)[0][-1]).lower() in KEPT:
            rest = sig[read_chain(sig, 1)[1]:]
            args = [literal_value(a) for a in split_args(rest)] if rest else []
            statements.append(('RUN', name_of(read_chain(sig, 1)[0][-1]).lower(), args))
        elif words[0] in ('EXEC', 'EXECUTE') and len(sig) > 1 and is_name(sig[1]):
            statements.append(translate_exec(cur, proc_params))
        elif words[0] in ('BACKUP', 'RESTORE') and words[1:2] == ['DATABASE'] and 'DISK' in words:
            statements.append(device_statement(sig))
        elif words[0] == 'SET' and len(sig) > 2 and words[-1] in ('ON', 'OFF') and '=' not in words:
            pass                                # T-SQL session option (SET NOCOUNT ON ...): nothing to do
        else:
            statements.append(rewrite(cur))
        cur = []
    return statements

# ---------------------------------------------------------------- sessions
SPIDS = itertools.count(51)

class Session(socketserver.BaseRequestHandler):
    settings = None

    def setup(self):
        self.db, self.out, self.last_done, self.packet_size = None, bytearray(), None, 4096
        self.spid, self.tran_id, self.in_tran = next(SPIDS) % 0x10000, 0, False
        self.log_sql = self.settings.getboolean('log_sql')

    # --- packets
    def recv_exact(self, n):
        data = b''
        while len(data) < n:
            chunk = self.request.recv(n - len(data))
            if not chunk:
                return None
            data += chunk
        return data

    def read_message(self):
        data, first_status = bytearray(), None
        while True:
            hdr = self.recv_exact(8)
            if hdr is None:
                return None
            typ, status, length = struct.unpack('>BBH', hdr[:4])
            body = self.recv_exact(length - 8)
            if body is None:
                return None
            first_status = status if first_status is None else first_status
            data += body
            if status & 0x01:
                return typ, first_status, bytes(data)

    def send(self, payload, typ=REPLY):
        size = self.packet_size - 8
        chunks = [payload[i:i + size] for i in range(0, len(payload), size)] or [b'']
        packets = []
        for n, chunk in enumerate(chunks, 1):
            last = n == len(chunks)
            packets.append(struct.pack('>BBHHBB', typ, last, len(chunk) + 8, self.spid, n % 256, 0) + chunk)
        self.request.sendall(b''.join(packets))

    # --- token stream of one reply
    def done(self, token=DONE, status=0, curcmd=0, count=0):
        self.last_done = len(self.out)
        self.out += struct.pack('<BHHQ', token, status | DONE_MORE, curcmd, count)

    def flush(self):
        if self.last_done is None:
            self.done()
        self.out[self.last_done + 1] &= 0xFF ^ DONE_MORE       # the last DONE ends the reply
        self.send(bytes(self.out))
        self.out, self.last_done = bytearray(), None

    def error(self, exc, token=DONE):
        if isinstance(exc, pymysql.MySQLError) and len(exc.args) > 1 and isinstance(exc.args[0], int):
            number, message = exc.args[0], str(exc.args[1])
            log.info('MariaDB error %s: %s', number, message)
        else:
            number, message = 50000, str(exc) or type(exc).__name__
            log.exception('request failed')
        self.out += error_token(number, message)
        self.done(token, DONE_ERROR)

    # --- MariaDB
    def connect_db(self):
        if self.db is not None:
            self.db.close()
        s = self.settings
        self.db = pymysql.connect(unix_socket=s['mariadb_unix_socket'], user=s['mariadb_user'],
                                  password=s['mariadb_password'], database=self.login_db, charset='utf8mb4',
                                  autocommit=True, client_flag=CLIENT.FOUND_ROWS)  # FOUND_ROWS: matched rows, as SQL Server
        self.db_exec("SET SESSION sql_mode = CONCAT(@@sql_mode, ',NO_BACKSLASH_ESCAPES,PIPES_AS_CONCAT')")
        self.in_tran = False

    def db_exec(self, sql, fetch=False):
        if self.log_sql:
            log.info('[%d] %s', self.spid, sql)
        with self.db.cursor() as cur:
            cur.execute(sql)
            return cur.fetchall() if fetch else None

    def proc_params(self, db, name):
        with self.db.cursor() as cur:
            cur.execute("SELECT PARAMETER_NAME, PARAMETER_MODE FROM information_schema.PARAMETERS"
                        " WHERE SPECIFIC_SCHEMA = COALESCE(%s, DATABASE()) AND SPECIFIC_NAME = %s"
                        " AND ROUTINE_TYPE = 'PROCEDURE' AND ORDINAL_POSITION > 0 ORDER BY ORDINAL_POSITION",
                        (db, name))
            return list(cur.fetchall())

    def run_sql(self, sql, token):
        """Run one MariaDB statement; every result set and count goes into the reply."""
        if isinstance(sql, tuple):
            return self.run_here(sql, token)
        if self.log_sql:
            log.info('[%d] %s', self.spid, sql)
        verb = sql.split(None, 1)[0].upper() if sql.strip() else ''
        with self.db.cursor() as cur:
            cur.execute(sql)
            if verb == 'USE':
                db = sql.split(None, 1)[1].strip().strip('`')
                self.out += envchange(1, b_varchar(db), b_varchar(''))
            while True:
                if cur.description is not None:
                    self.result_set(cur, token)
                elif verb in CURCMD:
                    self.done(token, DONE_COUNT, CURCMD[verb], cur.rowcount)
                elif 0 < cur.rowcount < 1 << 63:
                    self.done(token, DONE_COUNT, 0, cur.rowcount)
                else:
                    self.done(token)
                if not cur.nextset():
                    break

    # --- what MariaDB can't do: BACKUP / RESTORE DATABASE and procedures around them
    def run_here(self, statement, token):
        if statement[0] == 'KEEP':
            KEPT[statement[1]] = statement[2:]
        elif statement[0] == 'DEVICE':
            verb, db, path = statement[1], self.device_value(statement[2]), self.device_value(statement[3])
            path = re.sub(r'/+', '/', path.replace('\\', '/'))
            self.backup(db, path) if verb == 'BACKUP' else self.restore(db, path)
        else:                                       # RUN a kept procedure, statement by statement
            params, body = KEPT[statement[1]]
            values = dict(zip((p.lower() for p in params), statement[2]))
            for line in body.splitlines():
                if not line.strip() or line.strip().upper() in ('BEGIN', 'END') or line.strip().startswith('--'):
                    continue
                toks = [('raw', sql_literal(values[t[1][1:].lower()])) if t[0] == 'word' and t[1][1:].lower() in values
                        else t for t in tokenize(line)]
                for sql in translate(render(toks), self.proc_params):
                    self.run_sql(sql, DONEINPROC)
        self.done(token)

    def device_value(self, tok):
        if tok[0] == 'word' and tok[1].startswith('@'):
            return str(self.db_exec('SELECT ' + tok[1], fetch=True)[0][0])
        return tok[1][1:-1].replace("''", "'") if tok[0] == 'str' else name_of(tok)

    def mariadb_command(self, program):
        s = self.settings
        return [program, '--socket=' + s['mariadb_unix_socket'], '--user=' + s['mariadb_user']] + \
            (['--password=' + s['mariadb_password']] if s['mariadb_password'] else [])

    def backup(self, db, path):
        """The database as MariaDB's dump (its tables, rows and procedures) in the backup file."""
        os.makedirs(os.path.dirname(path) or '.', exist_ok=True)
        with open(path, 'wb') as f:
            done = subprocess.run(self.mariadb_command('mariadb-dump') + ['--routines', '--single-transaction', db],
                                  stdout=f, stderr=subprocess.PIPE)
        if done.returncode:
            raise ValueError(f"BACKUP DATABASE is terminating abnormally. {done.stderr.decode().strip()}")

    def restore(self, db, path):
        """The database replaced by the backup file's content (from backup() above)."""
        if not os.path.isfile(path):
            raise ValueError(f"Cannot open backup device '{path}'. Operating system error 2(The system cannot find "
                             "the file specified.). RESTORE DATABASE is terminating abnormally.")
        self.db_exec('DROP DATABASE IF EXISTS ' + quote_ident(db))
        self.db_exec('CREATE DATABASE ' + quote_ident(db) + ' CHARACTER SET utf8mb4')
        with open(path, 'rb') as f:
            done = subprocess.run(self.mariadb_command('mariadb') + [db], stdin=f, stderr=subprocess.PIPE)
        if done.returncode:
            raise ValueError(f"RESTORE DATABASE is terminating abnormally. {done.stderr.decode().strip()}")

    def result_set(self, cur, token):
        cols = [column_type(f) for f in cur._result.fields]     # pymysql's field descriptors
        rows = cur.fetchall()
        buf = bytearray(b'\x81' + struct.pack('<H', len(cols)))
        for (name, *_), t in zip(cur.description, cols):
            buf += struct.pack('<IH', 0, 0x0001) + t.info() + b_varchar(name[:128])   # flags: nullable
        for row in rows:
            buf += b'\xd1'
            for t, v in zip(cols, row):
                buf += t.encode(v)
        self.out += buf
        self.done(token, DONE_COUNT, CURCMD['SELECT'], len(rows))

    # --- requests
    def handle(self):
        log.info('[%d] connection from %s', self.spid, self.client_address)
        try:
            while True:
                msg = self.read_message()
                if msg is None:
                    break
                typ, status, data = msg
                if typ == PRELOGIN:
                    self.prelogin()
                    continue
                if typ == LOGIN7:
                    if not self.login(data):
                        break
                    continue
                if self.db is None:
                    break
                if typ == ATTENTION:
                    self.done(status=DONE_ATTN)
                else:
                    try:
                        self.reset_if_asked(status)
                        if not self.db.open:
                            self.connect_db()
                        handler = {BATCH: self.batch, RPC: self.rpc, TRANSACTION: self.transaction}.get(typ)
                        if handler is None:
                            raise ValueError(f'TDS packet type 0x{typ:02X} is not supported')
                        handler(data)
                    except Exception as e:
                        self.error(e)
                self.flush()
        except OSError as e:
            log.info('[%d] connection error: %s', self.spid, e)
        finally:
            if self.db is not None:
                self.db.close()
            log.info('[%d] connection closed', self.spid)

    def prelogin(self):
        options = [(0, bytes([16, 0, 0x10, 0, 0, 0])),  # version 16.0.4096
                   (1, b'\x02'),                        # ENCRYPT_NOT_SUP
                   (2, b'\x00'),                        # instance ok
                   (4, b'\x00')]                        # no MARS
        head, body = b'', b''
        for token, value in options:
            head += struct.pack('>BHH', token, 5 * len(options) + 1 + len(body), len(value))
            body += value
        self.send(head + b'\xff' + body)

    def login(self, data):
        packet_size = struct.unpack_from('<I', data, 8)[0]

        def field(offset):
            start, length = struct.unpack_from('<HH', data, offset)
            return data[start:start + 2 * length]
        user = field(40).decode('utf-16-le')
        password = bytes((((b ^ 0xA5) << 4) & 0xF0) | ((b ^ 0xA5) >> 4) for b in field(44)).decode('utf-16-le', 'replace')
        database = field(68).decode('utf-16-le') or 'master'
        s = self.settings
        if user.lower() != s['login_user'].lower() or password != s['login_password']:
            log.info('[%d] login failed for %r', self.spid, user)
            self.out += error_token(18456, f"Login failed for user '{user}'.", cls=14)
            self.done(status=DONE_ERROR)
            self.flush()
            return False
        self.login_db = database
        try:
            self.connect_db()
        except pymysql.MySQLError as e:
            log.info('[%d] cannot open database %r: %s', self.spid, database, e)
            message = f'Cannot open database "{database}" requested by the login. The login failed. ({e.args[-1]})'
            self.out += error_token(4060, message, cls=11)
            self.done(status=DONE_ERROR)
            self.flush()
            return False
        self.packet_size = packet_size if 512 <= packet_size <= 32767 else 4096
        self.out += envchange(1, b_varchar(database), b_varchar('master'))
        self.out += envchange(7, b_varbyte(COLLATION), b_varbyte(b''))
        self.out += envchange(2, b_varchar('us_english'), b_varchar(''))
        self.out += envchange(4, b_varchar(str(self.packet_size)), b_varchar('4096'))
        ack = b'\x01' + bytes.fromhex('74000004') + b_varchar('Microsoft SQL Server') + bytes([16, 0, 0x10, 0])
        self.out += b'\xad' + struct.pack('<H', len(ack)) + ack
        self.done()
        self.flush()
        log.info('[%d] %s logged in, database %s', self.spid, user, database)
        return True

    def reset_if_asked(self, status):
        # 0x08 reset connection, 0x10 reset but keep the transaction (pooled connection reused)
        if status & 0x08 or (status & 0x10 and not self.in_tran):
            if self.log_sql:
                log.info('[%d] reset connection', self.spid)
            self.connect_db()

    def batch(self, data):
        r = Reader(data).skip_all_headers()
        text = r.data[r.pos:].decode('utf-16-le')
        if self.log_sql:
            log.info('[%d] batch: %s', self.spid, text)
        for sql in translate(text, self.proc_params):
            try:
                self.run_sql(sql, DONE)
            except Exception as e:
                self.error(e)
                break

    def rpc(self, data):
        r = Reader(data).skip_all_headers()
        while r.more():
            n = r.u16()
            name = PROC_IDS.get(r.u16(), '?') if n == 0xFFFF else r.take(2 * n).decode('utf-16-le')
            r.u16()                                                  # option flags
            params = []
            while r.more() and r.data[r.pos] not in (0x80, 0xFF):    # 0x80/0xFF separate RPCs
                pname, flags = r.b_varchar(), r.u8()
                t, value = r.param()
                params.append((len(params), pname, flags, t, value))
            if r.more():
                r.u8()
            if self.log_sql:
                log.info('[%d] rpc %s %r', self.spid, name, [(p[1], p[4]) for p in params])
            try:
                parts = read_chain(tokenize(name), 0)[0]
                proc = name_of(parts[-1])
                if proc.lower() == 'sp_executesql':
                    self.executesql(params)
                else:
                    self.call_procedure(name_of(parts[-2]) if len(parts) > 1 else None, proc, params)
                self.out += b'\x79' + struct.pack('<i', 0)         # RETURNSTATUS 0
                self.done(DONEPROC)
            except Exception as e:
                self.error(e, DONEPROC)

    def call_procedure(self, db, proc, params):
        given = {p[1].lstrip('@').lower(): p for p in params}
        args, sets, outputs = [], [], []
        for n, (pname, mode) in enumerate(self.proc_params(db, proc), 1):
            p = given.get(pname.lower())
            if mode == 'IN' and not (p and p[2] & 0x01):
                args.append(sql_literal(p[4]) if p else 'NULL')
                continue
            var = f'@__p{n}'                    # OUTPUT: pass a session variable, read it afterwards
            sets.append(f"{var} = {sql_literal(p[4] if p and mode != 'OUT' else None)}")
            args.append(var)
            if p and p[2] & 0x01:
                outputs.append((p, var))
        if sets:
            self.db_exec('SET ' + ', '.join(sets))
        target = '.'.join(quote_ident(x) for x in (db, proc) if x)
        self.run_sql(f"CALL {target}({', '.join(args)})", DONEINPROC)
        self.return_values(outputs)

    def executesql(self, params):
        if not params:
            raise ValueError('sp_executesql without a statement')
        named = params[2:]
        if named:
            self.db_exec('SET ' + ', '.join(f"@{p[1].lstrip('@')} = {sql_literal(p[4])}" for p in named))
        for sql in translate(params[0][4] or '', self.proc_params):
            self.run_sql(sql, DONEINPROC)
        self.return_values([(p, '@' + p[1].lstrip('@')) for p in named if p[2] & 0x01])

    def return_values(self, outputs):
        if not outputs:
            return
        row = self.db_exec('SELECT ' + ', '.join(var for _, var in outputs), fetch=True)[0]
        for (p, _), value in sorted(zip(outputs, row), key=lambda x: x[0][0][0]):
            t = out_type(p[3])
            head = struct.pack('<H', p[0]) + b_varchar(p[1]) + b'\x01' + struct.pack('<IH', 0, 0x0001)
            self.out += b'\xac' + head + t.info() + t.encode(value)

    def transaction(self, data):
        r = Reader(data).skip_all_headers()
        request = r.u16()
        descriptor = b_varbyte(struct.pack('<Q', self.tran_id))
        if request == 5:                                             # begin
            isolation = r.u8() if r.more() else 0
            levels = {1: 'READ UNCOMMITTED', 2: 'READ COMMITTED', 3: 'REPEATABLE READ', 4: 'SERIALIZABLE'}
            if isolation in levels:
                self.db_exec('SET TRANSACTION ISOLATION LEVEL ' + levels[isolation])
            self.db_exec('START TRANSACTION')
            self.tran_id += 1
            self.in_tran = True
            self.out += envchange(8, b_varbyte(struct.pack('<Q', self.tran_id)), b'\x00')
        elif request in (7, 8):                                      # commit / rollback
            name = r.b_varchar() if r.more() else ''
            if name:
                raise ValueError('named transactions / savepoints are not supported')
            self.db_exec('COMMIT' if request == 7 else 'ROLLBACK')
            self.in_tran = False
            self.out += envchange(9 if request == 7 else 10, b'\x00', descriptor)
        else:
            raise ValueError(f'transaction request {request} is not supported')
        self.done()


class Server(socketserver.ThreadingTCPServer):
    allow_reuse_address = True
    daemon_threads = True

def main():
    logging.basicConfig(level=logging.INFO, format='%(asctime)s %(levelname)s %(message)s')
    Session.settings = load_settings()
    s = Session.settings
    with Server((s['listen_host'], int(s['listen_port'])), Session) as server:
        log.info('SQL Server stand-in on %s:%s -> MariaDB %s', s['listen_host'], s['listen_port'],
                 s['mariadb_unix_socket'])
        try:
            server.serve_forever()
        except KeyboardInterrupt:
            pass

if __name__ == '__main__':
    main()
