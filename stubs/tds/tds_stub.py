#!/usr/bin/env python3
# tds_stub.py - a stand-in for SQL Server used for local runs and tests. It listens on 127.0.0.1
# and speaks just enough TDS (the SQL Server wire protocol, MS-TDS) for System.Data.SqlClient:
# PRELOGIN without encryption, LOGIN7 with a SQL login, SQL batches, sp_executesql and the
# stored procedures kept as <name>.sql files beside this script. The data lives in a SQLite
# database made afresh from schema.sql at each start.
#
# Usage: python3 tds_stub.py [path/to/OnlineSzamla.config] [path/to/db.sqlite]
#   The port, database name, user and password come from the config's ConnectionString.
#   The database file defaults to $TDS_STUB_DB or szamladb.sqlite beside this script.
#   TDS_STUB_DEBUG=1 prints each request on stderr.
# Standard library only.

import datetime
import decimal
import os
import re
import socketserver
import sqlite3
import struct
import sys
import threading
import uuid
import xml.etree.ElementTree as ET

HERE = os.path.dirname(os.path.abspath(__file__))
DEBUG = os.environ.get("TDS_STUB_DEBUG", "") not in ("", "0")

# Packet types
PT_BATCH, PT_RPC, PT_REPLY, PT_ATTENTION, PT_LOGIN7, PT_TRANSMGR, PT_PRELOGIN = 1, 3, 4, 6, 0x10, 0x0E, 0x12
# Packet status bits
ST_EOM, ST_IGNORE, ST_RESET, ST_RESET_SKIPTRAN = 0x01, 0x02, 0x08, 0x10
# DONE status bits
DONE_MORE, DONE_ERROR, DONE_COUNT, DONE_ATTN = 0x01, 0x02, 0x10, 0x20
TOK_DONE, TOK_DONEPROC, TOK_DONEINPROC = 0xFD, 0xFE, 0xFF

# Hungarian_CI_AS: LCID 0x040E, ignore case/kana/width, sort id 0 (code page 1250).
COLLATION = bytes([0x0E, 0x04, 0xD0, 0x00, 0x00])
CODEPAGES = {0x040E: "cp1250", 0x0405: "cp1250", 0x0415: "cp1250", 0x041B: "cp1250", 0x0424: "cp1250",
             0x0418: "cp1250", 0x041A: "cp1250", 0x0419: "cp1251", 0x0408: "cp1253", 0x041F: "cp1254"}
PROC_IDS = {10: "sp_executesql", 11: "sp_prepare", 12: "sp_execute", 13: "sp_prepexec", 15: "sp_unprepare"}
SERVER_NAME = "tds_stub"
TDS74 = 0x74000004


def log(text):
    if DEBUG:
        sys.stderr.write(text + "\n")
        sys.stderr.flush()


# ---------------------------------------------------------------- configuration

def read_config(path):
    """Returns the ConnectionString's settings with lower-case keys."""
    root = ET.parse(path).getroot()
    el = root.find(".//ConnectionString")
    if el is None or not (el.text or "").strip():
        raise SystemExit("no ConnectionString in " + path)
    opts = {}
    for part in el.text.split(";"):
        if "=" in part:
            k, v = part.split("=", 1)
            opts[k.strip().lower()] = v.strip()

    def pick(*names, default=""):
        for n in names:
            if n in opts:
                return opts[n]
        return default
    source = pick("data source", "server", "address", "addr", "network address", default="127.0.0.1")
    port = 1433
    if "," in source:
        port = int(source.split(",", 1)[1].strip())
    return {"port": port,
            "database": pick("initial catalog", "database", default="szamladb"),
            "user": pick("user id", "uid", "user"),
            "password": pick("password", "pwd")}


def create_db(path):
    for suffix in ("", "-journal", "-wal", "-shm"):
        if os.path.exists(path + suffix):
            os.remove(path + suffix)
    db = sqlite3.connect(path)
    with open(os.path.join(HERE, "schema.sql"), encoding="utf-8") as f:
        db.executescript(f.read())
    db.commit()
    db.close()


# ---------------------------------------------------------------- small encoders

def b_varchar(s):
    data = s.encode("utf-16-le")[:510]
    return bytes([len(data) // 2]) + data


def us_varchar(s):
    data = s.encode("utf-16-le")
    return struct.pack("<H", len(data) // 2) + data


def envchange(kind, new, old):
    body = bytes([kind]) + new + old
    return b"\xE3" + struct.pack("<H", len(body)) + body


def done(token, status, rowcount=0, curcmd=0):
    return struct.pack("<BHHQ", token, status, curcmd, rowcount)


def message(number, text, cls=16, state=1, token=0xAA, proc=""):
    body = (struct.pack("<iBB", number, state, cls) + us_varchar(text) + b_varchar(SERVER_NAME)
            + b_varchar(proc) + struct.pack("<i", 1))
    return bytes([token]) + struct.pack("<H", len(body)) + body


def plp(data):
    if data is None:
        return b"\xFF" * 8
    out = struct.pack("<Q", len(data))
    if data:
        out += struct.pack("<I", len(data)) + data
    return out + b"\x00\x00\x00\x00"


def column_kind(values):
    kinds = {type(v) for v in values if v is not None}
    if not kinds:
        return "text"
    if kinds == {int}:
        return "int4" if all(v is None or -2**31 <= v < 2**31 for v in values) else "int8"
    if kinds <= {int, float}:
        return "float"
    if kinds == {bytes}:
        return "binary"
    if all(v is None or len(str(v)) <= 4000 for v in values):
        return "text"
    return "textmax"


def result_set(names, rows):
    """COLMETADATA and ROW tokens for one SQLite result."""
    kinds = [column_kind([r[i] for r in rows]) for i in range(len(names))]
    out = bytearray(b"\x81" + struct.pack("<H", len(names)))
    for name, kind in zip(names, kinds):
        out += struct.pack("<IH", 0, 0x0001)  # user type, flags: nullable
        out += {"int4": b"\x26\x04", "int8": b"\x26\x08", "float": b"\x6D\x08",
                "binary": b"\xA5\xFF\xFF", "text": b"\xE7\x40\x1F" + COLLATION,
                "textmax": b"\xE7\xFF\xFF" + COLLATION}[kind]
        out += b_varchar(name or "")
    for row in rows:
        out += b"\xD1"
        for v, kind in zip(row, kinds):
            if kind in ("int4", "int8", "float"):
                if v is None:
                    out += b"\x00"
                elif kind == "float":
                    out += b"\x08" + struct.pack("<d", float(v))
                else:
                    n = 4 if kind == "int4" else 8
                    out += bytes([n]) + int(v).to_bytes(n, "little", signed=True)
            elif kind == "binary":
                out += plp(v)
            else:
                data = None if v is None else str(v).encode("utf-16-le")
                if kind == "textmax":
                    out += plp(data)
                elif data is None:
                    out += b"\xFF\xFF"
                else:
                    out += struct.pack("<H", len(data)) + data
    return bytes(out)


# ---------------------------------------------------------------- parameter decoding (RPC)

FIXED = {0x1F: 0, 0x30: 1, 0x32: 1, 0x34: 2, 0x38: 4, 0x7F: 8, 0x3B: 4, 0x3E: 8, 0x3D: 8, 0x3A: 4,
         0x3C: 8, 0x7A: 4}
BYTELEN = (0x24, 0x26, 0x68, 0x6D, 0x6E, 0x6F)          # GUID, INTN, BITN, FLTN, MONEYN, DATETIMN
SHORTLEN = (0xA5, 0xA7, 0xAD, 0xAF, 0xE7, 0xEF)         # VARBINARY, VARCHAR, BINARY, CHAR, NVARCHAR, NCHAR
COLLATED = (0xA7, 0xAF, 0xE7, 0xEF, 0x23, 0x63)
UNICODE = (0xE7, 0xEF, 0x63)


class Reader:
    def __init__(self, data, pos=0):
        self.data, self.pos = data, pos

    def take(self, n):
        if self.pos + n > len(self.data):
            raise ValueError("truncated TDS message")
        b = self.data[self.pos:self.pos + n]
        self.pos += n
        return b

    def u8(self):
        return self.take(1)[0]

    def unpack(self, fmt):
        return struct.unpack(fmt, self.take(struct.calcsize(fmt)))[0]

    def read_plp(self):
        total = self.unpack("<Q")
        if total == 0xFFFFFFFFFFFFFFFF:
            return None
        chunks = []
        while True:
            n = self.unpack("<I")
            if n == 0:
                return b"".join(chunks)
            chunks.append(self.take(n))

    def type_info(self):
        t = self.u8()
        ti = {"type": t}
        if t in FIXED:
            ti["size"] = FIXED[t]
        elif t in BYTELEN:
            ti["size"] = self.u8()
        elif t in (0x6A, 0x6C):                          # DECIMALN, NUMERICN
            ti["size"], ti["precision"], ti["scale"] = self.take(3)
        elif t == 0x28:                                  # DATEN
            pass
        elif t in (0x29, 0x2A, 0x2B):                    # TIMEN, DATETIME2N, DATETIMEOFFSETN
            ti["scale"] = self.u8()
        elif t in SHORTLEN:
            ti["size"] = self.unpack("<H")
        elif t in (0x22, 0x23, 0x63):                    # IMAGE, TEXT, NTEXT
            ti["size"] = self.unpack("<I")
        elif t == 0xF1:                                  # XML
            if self.u8():
                self.take(2 * self.u8())
                self.take(2 * self.u8())
                self.take(2 * self.unpack("<H"))
        else:
            raise ValueError("unsupported parameter type 0x%02X" % t)
        if t in COLLATED:
            ti["collation"] = self.take(5)
        return ti

    def value(self, ti):
        t = ti["type"]
        if t in FIXED:
            raw = self.take(ti["size"])
        elif t in SHORTLEN and ti["size"] == 0xFFFF or t == 0xF1:
            raw = self.read_plp()
        elif t in SHORTLEN:
            n = self.unpack("<H")
            raw = None if n == 0xFFFF else self.take(n)
        elif t in (0x22, 0x23, 0x63):
            n = self.u8()
            if n == 0:
                raw = None
            else:
                self.take(n + 8)                         # text pointer and timestamp
                raw = self.take(self.unpack("<I"))
        else:
            n = self.u8()
            raw = self.take(n) if n else None
        return None if raw is None else decode_value(t, ti, raw)


def decode_value(t, ti, raw):
    if t in (0x30,):
        return raw[0]
    if t in (0x32, 0x68):
        return 1 if raw[0] else 0
    if t in (0x34, 0x38, 0x7F, 0x26):
        return int.from_bytes(raw, "little", signed=True)
    if t in (0x3B, 0x3E, 0x6D):
        return struct.unpack("<f" if len(raw) == 4 else "<d", raw)[0]
    if t in (0x3C, 0x7A, 0x6E):                          # money: 4 high bytes first when 8 long
        if len(raw) == 8:
            hi, lo = struct.unpack("<iI", raw)
            return float(decimal.Decimal((hi << 32) | lo) / 10000)
        return float(decimal.Decimal(struct.unpack("<i", raw)[0]) / 10000)
    if t in (0x3D, 0x3A, 0x6F):                          # DATETIME / SMALLDATETIME
        if len(raw) == 8:
            days, ticks = struct.unpack("<iI", raw)
            dt = datetime.datetime(1900, 1, 1) + datetime.timedelta(days=days, milliseconds=round(ticks * 10 / 3))
        else:
            days, minutes = struct.unpack("<HH", raw)
            dt = datetime.datetime(1900, 1, 1) + datetime.timedelta(days=days, minutes=minutes)
        return dt.isoformat(" ", timespec="milliseconds")
    if t in (0x6A, 0x6C):
        v = decimal.Decimal(int.from_bytes(raw[1:], "little")).scaleb(-ti["scale"])
        v = v if raw[0] else -v
        return int(v) if ti["scale"] == 0 else float(v)
    if t == 0x24:
        return str(uuid.UUID(bytes_le=raw)).upper()
    if t in (0x28, 0x29, 0x2A, 0x2B):
        date = tm = None
        scale = ti.get("scale", 0)
        if t in (0x29, 0x2A, 0x2B):
            tlen = 3 if scale <= 2 else 4 if scale <= 4 else 5
            units = int.from_bytes(raw[:tlen], "little")
            tm = datetime.timedelta(microseconds=units * 10 ** (6 - scale) if scale <= 6 else units // 10)
            raw = raw[tlen:]
        if t != 0x29:
            date = datetime.datetime(1, 1, 1) + datetime.timedelta(days=int.from_bytes(raw[:3], "little"))
        if t == 0x28:
            return date.date().isoformat()
        if t == 0x29:
            return str((datetime.datetime.min + tm).time())
        dt = date + tm
        if t == 0x2B:
            offset = struct.unpack("<h", raw[3:5])[0]
            dt = (dt + datetime.timedelta(minutes=offset)).replace(
                tzinfo=datetime.timezone(datetime.timedelta(minutes=offset)))
        return dt.isoformat(" ")
    if t in UNICODE or t == 0xF1:
        return raw.decode("utf-16-le")
    if t in (0xA7, 0xAF, 0x23):
        info = int.from_bytes(ti["collation"][:4], "little")
        enc = "utf-8" if info & (1 << 26) else CODEPAGES.get(info & 0xFFFFF, "cp1252")
        return raw.decode(enc, errors="replace")
    return bytes(raw)                                   # binary types


class Params(dict):
    """Named parameters without the '@'; looked up case-insensitively like T-SQL does."""
    def __missing__(self, key):
        for k in self:
            if k.lower() == key.lower():
                return dict.__getitem__(self, k)
        raise KeyError(key)


# ---------------------------------------------------------------- running SQL

HARMLESS = ("SET", "USE", "PRINT", "DBCC")


def split_sql(sql):
    statements, cur = [], ""
    for part in sql.split(";"):
        cur += part + ";"
        if sqlite3.complete_statement(cur):
            statements.append(cur)
            cur = ""
    if cur.strip():
        statements.append(cur)
    return [s for s in statements
            if re.sub(r"--[^\n]*|/\*.*?\*/|[\s;]", "", s, flags=re.S)]


def run_sql(db, sql, params):
    """Runs each statement; yields ('rows', names, rows) or ('count', n) (n < 0: no count)."""
    for stmt in split_sql(sql):
        first = re.sub(r"^(\s|--[^\n]*\n|/\*.*?\*/)*", "", stmt, flags=re.S).split(None, 1)
        if first and first[0].upper() in HARMLESS:
            yield ("count", -1)
            continue
        cur = db.execute(stmt, params)
        if cur.description:
            yield ("rows", [d[0] for d in cur.description], cur.fetchall())
        else:
            yield ("count", cur.rowcount)


def proc_file(name):
    name = name.split(".")[-1].strip("[]\"").lower()
    for f in os.listdir(HERE):
        if f.lower() == name + ".sql":
            return os.path.join(HERE, f)
    return None


# ---------------------------------------------------------------- the connection handler

class Handler(socketserver.BaseRequestHandler):
    spid_lock = threading.Lock()
    next_spid = 51

    def setup(self):
        with Handler.spid_lock:
            self.spid = Handler.next_spid
            Handler.next_spid += 1
        self.packet_size = 4096
        self.tds_version = TDS74
        self.db = None

    def finish(self):
        if self.db is not None:
            self.db.close()

    # -- framing
    def recv_exact(self, n):
        buf = b""
        while len(buf) < n:
            chunk = self.request.recv(n - len(buf))
            if not chunk:
                return None
            buf += chunk
        return buf

    def read_message(self):
        payload, first_type, first_status = b"", None, 0
        while True:
            header = self.recv_exact(8)
            if header is None:
                return None
            ptype, status, length = struct.unpack(">BBH", header[:4])
            body = self.recv_exact(length - 8) if length > 8 else b""
            if body is None:
                return None
            if first_type is None:
                first_type, first_status = ptype, status
            payload += body
            if status & ST_EOM:
                return first_type, first_status | (status & ST_IGNORE), payload

    def send(self, payload, ptype=PT_REPLY):
        room = self.packet_size - 8
        chunks = [payload[i:i + room] for i in range(0, len(payload), room)] or [b""]
        out = bytearray()
        for i, chunk in enumerate(chunks):
            last = i == len(chunks) - 1
            out += struct.pack(">BBHHBB", ptype, ST_EOM if last else 0, len(chunk) + 8, self.spid,
                               (i + 1) % 256, 0) + chunk
        self.request.sendall(bytes(out))

    # -- the loop
    def handle(self):
        logged_in = False
        while True:
            msg = self.read_message()
            if msg is None:
                return
            ptype, status, payload = msg
            log("[%d] packet type 0x%02X status 0x%02X, %d bytes" % (self.spid, ptype, status, len(payload)))
            if status & ST_IGNORE:
                continue
            if ptype == PT_PRELOGIN and not logged_in:
                self.prelogin(payload)
            elif ptype == PT_LOGIN7 and not logged_in:
                logged_in = self.login(payload)
                if not logged_in:
                    return
            elif not logged_in:
                log("[%d] request before login; closing" % self.spid)
                return
            elif ptype == PT_ATTENTION:
                self.send(done(TOK_DONE, DONE_ATTN))
            else:
                prefix = b""
                if status & (ST_RESET | ST_RESET_SKIPTRAN):
                    if self.db.in_transaction:
                        self.db.rollback()
                    prefix = envchange(18, b"\x00", b"\x00")   # reset-connection acknowledgement
                try:
                    if ptype == PT_BATCH:
                        reply = self.batch(payload)
                    elif ptype == PT_RPC:
                        reply = self.rpc(payload)
                    else:
                        raise ValueError("request type 0x%02X (transactions, bulk load) is not supported" % ptype)
                except Exception as e:                        # a request the stand-in cannot read
                    log("[%d] cannot serve the request: %r" % (self.spid, e))
                    reply = message(50000, "tds_stub: %s" % e) + done(TOK_DONE, DONE_ERROR)
                self.send(prefix + reply)

    def prelogin(self, payload):
        r = Reader(payload)
        options = {}
        while True:
            token = r.u8()
            if token == 0xFF:
                break
            off, ln = struct.unpack(">HH", r.take(4))
            options[token] = payload[off:off + ln]
        encryption = options.get(1, b"\x00")[:1] or b"\x00"
        log("[%d] PRELOGIN, client encryption option %d" % (self.spid, encryption[0]))
        if encryption[0] in (1, 3):
            print("tds_stub: a client asked for encryption (Encrypt=true?); this stand-in does not encrypt,"
                  " so that client will give up", file=sys.stderr, flush=True)
        values = [(0, bytes([13, 0, 0x0F, 0xA1, 0, 0])),    # VERSION 13.0.4001
                  (1, b"\x02"),                             # ENCRYPTION: ENCRYPT_NOT_SUP
                  (2, b"\x00"),                             # INSTOPT
                  (3, b""),                                 # THREADID
                  (4, b"\x00")]                             # MARS off
        offset = 5 * len(values) + 1
        head, body = bytearray(), bytearray()
        for token, value in values:
            head += struct.pack(">BHH", token, offset + len(body), len(value))
            body += value
        self.send(bytes(head) + b"\xFF" + bytes(body))

    def login(self, p):
        cfg = self.server.cfg
        tds_version, packet_size = struct.unpack_from("<II", p, 4)

        def field(i):
            off, ln = struct.unpack_from("<HH", p, 36 + 4 * i)
            return p[off:off + 2 * ln]
        user = field(1).decode("utf-16-le")
        password = bytes(((b ^ 0xA5) >> 4) | (((b ^ 0xA5) & 0x0F) << 4) for b in field(2)).decode("utf-16-le")
        database = field(8).decode("utf-16-le") or cfg["database"]
        sspi_len = struct.unpack_from("<H", p, 80)[0]
        log("[%d] LOGIN7 tds 0x%08X packet %d user %r database %r app %r" % (
            self.spid, tds_version, packet_size, user, database, field(3).decode("utf-16-le")))
        if tds_version in (0x72090002, 0x730A0003, 0x730B0003, TDS74):
            self.tds_version = tds_version
        if sspi_len or not user:
            err = message(18452, "Login failed. The login is from an untrusted domain and cannot be used with"
                          " Integrated authentication (the stand-in takes SQL logins only).", cls=14)
        elif user != cfg["user"] or password != cfg["password"]:
            err = message(18456, "Login failed for user '%s'." % user, cls=14)
        elif database.lower() != cfg["database"].lower():
            err = message(4060, "Cannot open database \"%s\" requested by the login. The login failed." % database, cls=11)
        else:
            err = None
        if err:
            log("[%d] login refused" % self.spid)
            self.send(err + done(TOK_DONE, DONE_ERROR))
            return False
        if 512 <= packet_size <= 32767:
            old, self.packet_size = self.packet_size, packet_size
        else:
            old = self.packet_size
        self.db = sqlite3.connect(self.server.db_path, isolation_level=None, timeout=10)
        ack = (b"\x01" + struct.pack(">I", self.tds_version) + b_varchar("Microsoft SQL Server")
               + bytes([13, 0, 0x0F, 0xA1]))
        self.send(envchange(1, b_varchar(cfg["database"]), b_varchar("master"))
                  + envchange(7, b"\x05" + COLLATION, b"\x00")
                  + envchange(2, b_varchar("us_english"), b_varchar(""))
                  + envchange(4, b_varchar(str(self.packet_size)), b_varchar(str(old)))
                  + b"\xAD" + struct.pack("<H", len(ack)) + ack
                  + done(TOK_DONE, 0))
        return True

    def skip_headers(self, p):
        return struct.unpack_from("<I", p, 0)[0] if self.tds_version >= 0x72000000 else 0

    def run(self, sql, params, in_proc):
        """Tokens for the results of sql; returns (bytes, error?)."""
        out = bytearray()
        token = TOK_DONEINPROC if in_proc else TOK_DONE
        try:
            for res in run_sql(self.db, sql, params):
                if res[0] == "rows":
                    out += result_set(res[1], res[2])
                    out += done(token, DONE_MORE | DONE_COUNT, len(res[2]), 0xC1)
                else:
                    out += done(token, DONE_MORE | (DONE_COUNT if res[1] >= 0 else 0), max(res[1], 0))
        except (sqlite3.Error, ValueError) as e:
            log("[%d] error: %s" % (self.spid, e))
            return bytes(out + message(50000, str(e))), True
        return bytes(out), False

    def batch(self, p):
        sql = p[self.skip_headers(p):].decode("utf-16-le")
        log("[%d] SQLBatch: %s" % (self.spid, sql.strip()))
        out, failed = self.run(sql, Params(), in_proc=False)
        return finish_with(out, TOK_DONE, failed)

    def rpc(self, p):
        r = Reader(p, self.skip_headers(p))
        out = bytearray()
        while r.pos < len(p):
            n = r.unpack("<H")
            name = PROC_IDS.get(r.unpack("<H"), "proc#?") if n == 0xFFFF else r.take(2 * n).decode("utf-16-le")
            r.unpack("<H")                                   # option flags
            params = []
            while r.pos < len(p) and p[r.pos] not in (0x80, 0xFE, 0xFF):
                pname = r.take(2 * r.u8()).decode("utf-16-le")
                r.u8()                                       # status flags (output parameters are not returned)
                ti = r.type_info()
                params.append((pname, r.value(ti)))
            more = r.pos < len(p)
            if more:
                r.u8()                                       # batch separator
            log("[%d] RPC %s %r" % (self.spid, name, params))
            body, failed = self.call(name, params)
            out += finish_with(body, TOK_DONEPROC, failed, more, proc=not failed)
        return bytes(out)

    def call(self, name, params):
        short = name.split(".")[-1].strip("[]").lower()
        if short == "sp_executesql":
            if not params:
                return message(8144, "sp_executesql needs a statement."), True
            named = Params((k.lstrip("@"), v) for k, v in params[2:])
            return self.run(params[0][1] or "", named, in_proc=True)
        if short == "sp_reset_connection":
            return b"", False
        path = proc_file(short)
        if path is None:
            return message(2812, "Could not find stored procedure '%s'." % name), True
        with open(path, encoding="utf-8") as f:
            sql = f.read()
        return self.run(sql, Params((k.lstrip("@"), v) for k, v in params), in_proc=True)


def finish_with(body, token, failed, more=False, proc=False):
    """Ends a reply: RETURNSTATUS for a procedure that ran, then the closing DONE/DONEPROC."""
    status = (DONE_MORE if more else 0) | (DONE_ERROR if failed else 0)
    if token == TOK_DONE and not failed and body:
        # the last statement's DONE closes the batch: clear its MORE bit instead of adding a DONE
        last = bytearray(body)
        st = struct.unpack_from("<H", last, len(last) - 12)[0] & ~DONE_MORE
        struct.pack_into("<H", last, len(last) - 12, st)
        return bytes(last)
    tail = struct.pack("<Bi", 0x79, 0) if proc else b""
    return body + tail + done(token, status)


class Server(socketserver.ThreadingTCPServer):
    allow_reuse_address = True
    daemon_threads = True


def main():
    config = sys.argv[1] if len(sys.argv) > 1 else os.path.join(HERE, "..", "OnlineSzamla.config")
    db_path = (sys.argv[2] if len(sys.argv) > 2 else
               os.environ.get("TDS_STUB_DB") or os.path.join(HERE, "szamladb.sqlite"))
    cfg = read_config(config)
    create_db(db_path)
    server = Server(("127.0.0.1", cfg["port"]), Handler)
    server.cfg, server.db_path = cfg, os.path.abspath(db_path)
    print("database %s" % server.db_path, flush=True)
    print("listening on 127.0.0.1:%d" % cfg["port"], flush=True)
    try:
        server.serve_forever()
    except KeyboardInterrupt:
        pass
    finally:
        server.server_close()


if __name__ == "__main__":
    main()
