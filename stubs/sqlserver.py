#!/usr/bin/env python3
"""Stand-in for SQL Server: the named instance FileStore on this machine, as far as FileStoreDB
and Mono's SqlClient use it. It is not SQL Server.

It covers: the instance lookup over UDP port 1434 (SQL Server Resolution Protocol); TDS 7.4
without encryption (prelogin, login with the passwords of logins made by sp_addlogin, where an
empty login name is the server's administrator, SQL batches, RPC calls to stored procedures and
to sp_executesql, result sets of int, nvarchar, bit, datetime and varbinary, row counts, return
status, error tokens); and the T-SQL that FileStoreDB and its schema send: USE, sp_databases,
sp_attach_db, master.dbo.syslogins, sp_addlogin, sp_grantdbaccess, sp_addrolemember,
CREATE TABLE with T-SQL types and IDENTITY, CREATE PROCEDURE, GO, GETDATE(), CHARINDEX(),
SELECT, INSERT, UPDATE and DELETE. Text compares as SQL Server's default collation does:
case-insensitive, trailing spaces ignored.

Each database is one SQLite file (sqlite3); logins and attached databases are kept in
master.json in the data folder.

    sqlserver.py --data DIR [--port 14330] [--instance FileStore]   serve
    sqlserver.py --create FILE SCRIPT                                 make a database file
"""
import argparse
import datetime
import fcntl
import json
import os
import re
import socket
import socketserver
import sqlite3
import struct
import sys
import threading

LOCK = threading.RLock()


# ---------------------------------------------------------------- T-SQL on SQLite

def tsql_collate(a, b):
    a, b = a.rstrip(" ").lower(), b.rstrip(" ").lower()
    return (a > b) - (a < b)


def datetime_text(value):
    """How a datetime is stored: the form parse_datetime reads back."""
    return value.strftime("%Y-%m-%d %H:%M:%S.%f")[:23]


def now_text():
    return datetime_text(datetime.datetime.now())


def charindex(find, text, start=1):
    if find is None or text is None:
        return None
    return str(text).lower().find(str(find).lower(), max(int(start), 1) - 1) + 1


def parse_datetime(raw):
    text = raw.decode() if isinstance(raw, bytes) else raw
    for fmt in ("%Y-%m-%d %H:%M:%S.%f", "%Y-%m-%d %H:%M:%S", "%Y-%m-%d"):
        try:
            return datetime.datetime.strptime(text, fmt)
        except ValueError:
            pass
    return text


class Bit(int):
    """A value read from a bit column."""


# Declared T-SQL types decide how a stored value comes back, and so its TDS type.
for name in ("datetime", "smalldatetime", "date"):
    sqlite3.register_converter(name, parse_datetime)
sqlite3.register_converter("bit", lambda raw: Bit(int(raw)))
for name in ("image", "varbinary", "binary"):
    sqlite3.register_converter(name, bytes)
for name in ("nvarchar", "varchar", "nchar", "char", "ntext", "text", "sysname"):
    sqlite3.register_converter(name, lambda raw: raw.decode("utf-8"))
for name in ("int", "integer", "bigint", "smallint", "tinyint"):
    sqlite3.register_converter(name, int)

TEXT_TYPES = r"(?:n?varchar|n?char|n?text|sysname)"


def open_db(path):
    db = sqlite3.connect(path, detect_types=sqlite3.PARSE_DECLTYPES, isolation_level=None,
                         check_same_thread=False)
    db.create_collation("TSQL", tsql_collate)
    db.create_function("GETDATE", 0, now_text)
    db.create_function("CHARINDEX", 2, charindex)
    db.create_function("CHARINDEX", 3, charindex)
    db.execute("CREATE TABLE IF NOT EXISTS sys_procedures (name TEXT PRIMARY KEY COLLATE NOCASE,"
               " params TEXT, body TEXT)")
    db.execute("CREATE TABLE IF NOT EXISTS sys_users (name TEXT PRIMARY KEY COLLATE NOCASE,"
               " roles TEXT)")
    return db


def split_outside_quotes(text, sep):
    """Splits on sep where it stands outside '...' and [...]."""
    parts, cur, quote = [], [], None
    for ch in text:
        if quote:
            if ch == quote:
                quote = None
        elif ch == "'":
            quote = "'"
        elif ch == "[":
            quote = "]"
        elif ch == sep:
            parts.append("".join(cur))
            cur = []
            continue
        cur.append(ch)
    parts.append("".join(cur))
    return parts


def map_outside_quotes(text, fn):
    """Applies fn to the parts of text outside string literals."""
    pieces = re.split(r"('(?:[^']|'')*')", text)
    return "".join(p if i % 2 else fn(p) for i, p in enumerate(pieces))


def strip_comments(text):
    return re.sub(r"('(?:[^']|'')*')|--[^\n]*|/\*.*?\*/", lambda m: m.group(1) or "", text, flags=re.S)


def split_go(script):
    return [b for b in re.split(r"(?im)^\s*GO\s*$", script) if b.strip()]


def to_sqlite(sql):
    """The T-SQL spellings that SQLite reads otherwise: N'..', @params, dbo. prefixes."""
    def fix(part):
        part = re.sub(r"\b\w+\.dbo\.|\bdbo\.", "", part, flags=re.I)
        part = re.sub(r"@(\w+)", r":\1", part)
        return re.sub(r"\bN$", "", part)
    return map_outside_quotes(sql, fix)


def create_table_sql(sql):
    def fix(part):
        part = re.sub(r"\b(?:int|bigint)\s+IDENTITY\s*(?:\(\s*\d+\s*,\s*\d+\s*\))?(?:\s+NOT\s+NULL)?"
                      r"(?:\s+PRIMARY\s+KEY(?:\s+CLUSTERED)?)?",
                      "INTEGER PRIMARY KEY AUTOINCREMENT", part, flags=re.I)
        return re.sub(r"\b(" + TEXT_TYPES + r"\s*(?:\(\s*(?:\d+|max)\s*\))?)", r"\1 COLLATE TSQL",
                      part, flags=re.I)
    return to_sqlite(map_outside_quotes(sql, fix))


def parse_value(token, params):
    token = token.strip()
    m = re.fullmatch(r"N?'((?:[^']|'')*)'", token, re.S)
    if m:
        return m.group(1).replace("''", "'")
    if token.startswith("@"):
        return params.get(token[1:].lower())
    if re.fullmatch(r"-?\d+", token):
        return int(token)
    if token.upper() == "NULL":
        return None
    return token.strip("[]")


def parse_args(text, params):
    """EXEC arguments: positional values and @name = value pairs."""
    positional, named = [], {}
    if not text.strip():
        return positional, named
    for arg in split_outside_quotes(text, ","):
        m = re.match(r"\s*@(\w+)\s*=(.*)$", arg, re.S)
        if m:
            named[m.group(1).lower()] = parse_value(m.group(2), params)
        else:
            positional.append(parse_value(arg, params))
    return positional, named


class SqlError(Exception):
    def __init__(self, number, message, severity=16):
        super().__init__(message)
        self.number, self.message, self.severity = number, message, severity


class Server:
    """Logins, attached databases and their files."""

    def __init__(self, data_dir, name, instance):
        self.data_dir, self.name, self.instance = data_dir, name, instance
        os.makedirs(data_dir, exist_ok=True)
        self.meta_path = os.path.join(data_dir, "master.json")
        self.meta = {"logins": {}, "databases": {}}
        if os.path.exists(self.meta_path):
            with open(self.meta_path) as f:
                self.meta = json.load(f)

    def save(self):
        with open(self.meta_path, "w") as f:
            json.dump(self.meta, f, indent=1)

    def database_path(self, name):
        for db, path in self.meta["databases"].items():
            if db.lower() == name.lower():
                return db, path
        return None, None

    def login(self, user, password, database):
        if user and self.meta["logins"].get(user.lower(), {}).get("password") != password:
            raise SqlError(18456, "Login failed for user '%s'." % user, 14)
        session = Session(self, user)
        if database:
            try:
                session.use(database)
            except SqlError:
                raise SqlError(4060, 'Cannot open database "%s" requested by the login. '
                               'The login failed.' % database, 11)
        return session


class Result:
    def __init__(self, columns=None, rows=None, count=None):
        self.columns, self.rows, self.count = columns, rows, count


class Session:
    def __init__(self, server, user):
        self.server, self.user = server, user
        self.database, self.db = "master", None

    # -- databases
    def use(self, name):
        if name.lower() == "master":
            self.switch("master", None)
            return
        db_name, path = self.server.database_path(name)
        if path is None:
            raise SqlError(911, "Database '%s' does not exist. Make sure that the name is entered "
                           "correctly." % name)
        db = open_db(path)
        if self.user and not db.execute("SELECT 1 FROM sys_users WHERE name = ?",
                                        (self.user,)).fetchone():
            db.close()
            raise SqlError(916, "The server principal \"%s\" is not able to access the database "
                           "\"%s\" under the current security context." % (self.user, db_name), 14)
        self.switch(db_name, db)

    def switch(self, name, db):
        if self.db is not None:
            self.db.close()
        self.database, self.db = name, db

    def master_db(self):
        """master's catalog views, made from master.json for each statement."""
        db = open_db(":memory:")
        db.execute("CREATE TABLE syslogins (name nvarchar(128) COLLATE TSQL, password nvarchar(128))")
        db.executemany("INSERT INTO syslogins VALUES (?, ?)",
                       [(v["name"], v["password"]) for v in self.server.meta["logins"].values()])
        db.execute("CREATE TABLE sysdatabases (name nvarchar(128) COLLATE TSQL, filename nvarchar(260))")
        db.executemany("INSERT INTO sysdatabases VALUES (?, ?)",
                       [("master", "")] + list(self.server.meta["databases"].items()))
        return db

    # -- batches
    def execute(self, sql, params=None):
        """Runs a batch; yields a Result per statement."""
        params = {k.lower(): v for k, v in (params or {}).items()}
        sql = strip_comments(sql)
        if re.match(r"\s*CREATE\s+PROC", sql, re.I):
            yield self.create_procedure(sql)
            return
        for statement in split_outside_quotes(sql, ";"):
            if statement.strip():
                yield from self.statement(statement.strip(), params)

    def statement(self, sql, params):
        m = re.match(r"USE\s+\[?(\w+)\]?\s*$", sql, re.I)
        if m:
            self.use(m.group(1))
            yield Result()
            return
        m = re.match(r"(?:EXEC(?:UTE)?\s+)?(\[?[\w.]+\]?)(.*)$", sql, re.I | re.S)
        first = sql.split(None, 1)[0].upper()
        if m and (first in ("EXEC", "EXECUTE") or m.group(1).lower().startswith("sp_")):
            positional, named = parse_args(m.group(2), params)
            yield from self.call(m.group(1).strip("[]").split(".")[-1], positional, named)
            return
        if first == "SET":
            yield Result()
            return
        uses_master = self.db is None or re.search(r"\bmaster\.", sql, re.I)
        if re.match(r"CREATE\s+TABLE", sql, re.I):
            sql = create_table_sql(sql)
        else:
            sql = to_sqlite(sql)
        yield self.run_sqlite(sql, params, uses_master)

    def run_sqlite(self, sql, params, uses_master):
        db = self.master_db() if uses_master else self.db
        names = set(n.lower() for n in re.findall(r":(\w+)", sql))
        values = {n: sqlite_value(v) for n, v in params.items() if n in names}
        sql = re.sub(r":(\w+)", lambda m: ":" + m.group(1).lower(), sql)
        try:
            cursor = db.execute(sql, values)
            if cursor.description:
                return Result([d[0] for d in cursor.description], cursor.fetchall())
            return Result(count=cursor.rowcount if cursor.rowcount >= 0 else None)
        except sqlite3.Error as e:
            m = re.match(r"no such (?:table|function): ([\w.]+)", str(e))
            if m:
                raise SqlError(208, "Invalid object name '%s'." % m.group(1))
            raise SqlError(102, "Incorrect syntax or invalid statement: %s" % e, 15)

    # -- procedures
    def create_procedure(self, sql):
        m = re.match(r"\s*CREATE\s+PROC(?:EDURE)?\s+(?:dbo\.)?\[?(\w+)\]?(.*?)\bAS\b(.*)$",
                     sql, re.I | re.S)
        if not m or self.db is None:
            raise SqlError(102, "Incorrect syntax near 'PROCEDURE'.", 15)
        params = []
        for decl in split_outside_quotes(m.group(2).strip().strip("()"), ","):
            p = re.match(r"\s*@(\w+)\s+[\w()]+(?:\s*=\s*(.+?))?(?:\s+OUT(?:PUT)?)?\s*$", decl, re.I | re.S)
            if p:
                default = parse_value(p.group(2), {}) if p.group(2) else None
                params.append([p.group(1).lower(), default])
        body = re.sub(r"^\s*BEGIN\b(.*)\bEND\s*;?\s*$", r"\1", m.group(3), flags=re.I | re.S)
        self.db.execute("INSERT OR REPLACE INTO sys_procedures VALUES (?, ?, ?)",
                        (m.group(1), json.dumps(params), body))
        return Result()

    def call(self, name, positional, named):
        system = SYSTEM_PROCEDURES.get(name.lower())
        if system:
            yield from system(self, positional, named)
            return
        row = self.db.execute("SELECT params, body FROM sys_procedures WHERE name = ?",
                              (name,)).fetchone() if self.db is not None else None
        if row is None:
            raise SqlError(2812, "Could not find stored procedure '%s'." % name)
        values = {}
        for i, (param, default) in enumerate(json.loads(row[0])):
            values[param] = positional[i] if i < len(positional) else named.get(param, default)
        unknown = set(named) - set(values)
        if unknown:
            raise SqlError(8145, "@%s is not a parameter for procedure %s." % (unknown.pop(), name))
        yield from self.execute(row[1], values)

    def sp_databases(self, positional, named):
        rows = [(db, 0, None) for db in ["master"] + list(self.server.meta["databases"])]
        yield Result(["DATABASE_NAME", "DATABASE_SIZE", "REMARKS"], rows)

    def sp_attach_db(self, positional, named):
        args = positional + list(named.values())
        name, files = args[0], args[1:]
        if self.server.database_path(name)[1]:
            raise SqlError(1801, "Database '%s' already exists. Choose a different database "
                           "name." % name)
        path = files[0].replace("\\", "/") if files else None
        if not path or not os.path.isfile(path):
            raise SqlError(5120, "Unable to open the physical file \"%s\". Operating system "
                           "error 2: \"2(The system cannot find the file specified.)\"." % files[0])
        self.server.meta["databases"][name] = os.path.abspath(path)
        self.server.save()
        yield Result()

    def sp_addlogin(self, positional, named):
        login = named.get("loginame", positional[0] if positional else None)
        password = named.get("passwd", positional[1] if len(positional) > 1 else None)
        if login.lower() in self.server.meta["logins"]:
            raise SqlError(15025, "The server principal '%s' already exists." % login)
        self.server.meta["logins"][login.lower()] = {"name": login, "password": password or ""}
        self.server.save()
        yield Result()

    def sp_grantdbaccess(self, positional, named):
        login = named.get("loginame", positional[0] if positional else None)
        if self.db is None or login.lower() not in self.server.meta["logins"]:
            raise SqlError(15007, "'%s' is not a valid login or you do not have permission." % login)
        self.db.execute("INSERT OR IGNORE INTO sys_users VALUES (?, '')", (login,))
        yield Result()

    def sp_addrolemember(self, positional, named):
        role = named.get("rolename", positional[0] if positional else None)
        member = named.get("membername", positional[1] if len(positional) > 1 else None)
        row = self.db.execute("SELECT roles FROM sys_users WHERE name = ?", (member,)).fetchone() \
            if self.db is not None else None
        if row is None:
            raise SqlError(15410, "User or role '%s' does not exist in this database." % member)
        roles = set(filter(None, (row[0] or "").split(","))) | {role}
        self.db.execute("UPDATE sys_users SET roles = ? WHERE name = ?", (",".join(sorted(roles)), member))
        yield Result()


SYSTEM_PROCEDURES = {
    "sp_databases": Session.sp_databases,
    "sp_attach_db": Session.sp_attach_db,
    "sp_addlogin": Session.sp_addlogin,
    "sp_grantdbaccess": Session.sp_grantdbaccess,
    "sp_addrolemember": Session.sp_addrolemember,
}


def sqlite_value(value):
    if isinstance(value, bool):
        return int(value)
    if isinstance(value, datetime.datetime):
        return datetime_text(value)
    return value


# ---------------------------------------------------------------- TDS

def b_varchar(text):
    data = text.encode("utf-16-le")
    return struct.pack("<B", len(text)) + data


def us_varchar(text):
    return struct.pack("<H", len(text)) + text.encode("utf-16-le")


COLLATION = bytes([0x09, 0x04, 0xD0, 0x00, 0x34])  # SQL_Latin1_General_CP1_CI_AS
DONE, DONEPROC, DONEINPROC = 0xFD, 0xFE, 0xFF
DONE_MORE, DONE_ERROR, DONE_COUNT, DONE_ATTN = 0x01, 0x02, 0x10, 0x20


def done(token, status, count=None):
    if count is not None:
        status |= DONE_COUNT
    return struct.pack("<BHHQ", token, status, 0xC1, count or 0)


def error_token(err, server_name):
    body = (struct.pack("<iBB", err.number, 1, err.severity) + us_varchar(err.message) +
            b_varchar(server_name) + b_varchar("") + struct.pack("<i", 1))
    return struct.pack("<BH", 0xAA, len(body)) + body


def env_change(kind, new, old=b"\x00"):
    body = struct.pack("<B", kind) + new + old
    return struct.pack("<BH", 0xE3, len(body)) + body


def column_kind(values):
    """The TDS type of a result column, from its first value that is not NULL."""
    for v in values:
        if v is None:
            continue
        if isinstance(v, Bit) or isinstance(v, bool):
            return "bit"
        if isinstance(v, int):
            return "int" if -2**31 <= v < 2**31 else "bigint"
        if isinstance(v, float):
            return "float"
        if isinstance(v, datetime.datetime):
            return "datetime"
        if isinstance(v, (bytes, bytearray, memoryview)):
            return "varbinary"
        return "nvarchar"
    return "nvarchar"


def plp(data):
    if data is None:
        return b"\xff" * 8
    out = struct.pack("<Q", len(data))
    if data:
        out += struct.pack("<I", len(data)) + data
    return out + struct.pack("<I", 0)


def encode_value(kind, v):
    if kind == "nvarchar":
        return plp(None if v is None else str(v).encode("utf-16-le"))
    if kind == "varbinary":
        return plp(None if v is None else bytes(v))
    if v is None:
        return b"\x00"
    if kind == "bit":
        return b"\x01" + struct.pack("<B", 1 if v else 0)
    if kind == "int":
        return b"\x04" + struct.pack("<i", v)
    if kind == "bigint":
        return b"\x08" + struct.pack("<q", v)
    if kind == "float":
        return b"\x08" + struct.pack("<d", v)
    if kind == "datetime":
        delta = v - datetime.datetime(1900, 1, 1)
        ticks = round((delta.seconds + delta.microseconds / 1e6) * 300)
        return b"\x08" + struct.pack("<iI", delta.days, ticks)
    raise ValueError(kind)


TYPE_INFO = {
    "nvarchar": b"\xe7\xff\xff" + COLLATION, "varbinary": b"\xa5\xff\xff", "bit": b"\x68\x01",
    "int": b"\x26\x04", "bigint": b"\x26\x08", "float": b"\x6d\x08", "datetime": b"\x6f\x08",
}


def result_set(result):
    kinds = [column_kind([row[i] for row in result.rows]) for i in range(len(result.columns))]
    out = struct.pack("<BH", 0x81, len(kinds))
    for name, kind in zip(result.columns, kinds):
        out += struct.pack("<IH", 0, 0x0001) + TYPE_INFO[kind] + b_varchar(name)
    for row in result.rows:
        out += b"\xd1" + b"".join(encode_value(k, v) for k, v in zip(kinds, row))
    return out


class Reader:
    def __init__(self, data):
        self.data, self.pos = data, 0

    def take(self, n):
        chunk = self.data[self.pos:self.pos + n]
        self.pos += n
        return chunk

    def unpack(self, fmt):
        return struct.unpack(fmt, self.take(struct.calcsize(fmt)))[0]

    def text(self, chars):
        return self.take(chars * 2).decode("utf-16-le")

    def plp(self):
        total = self.unpack("<Q")
        if total == 0xFFFFFFFFFFFFFFFF:
            return None
        parts = []
        while True:
            n = self.unpack("<I")
            if n == 0:
                return b"".join(parts)
            parts.append(self.take(n))

    def param_value(self):
        """TYPE_INFO and value of an RPC parameter."""
        t = self.unpack("<B")
        fixed = {0x30: "<B", 0x32: "<B", 0x34: "<h", 0x38: "<i", 0x7F: "<q", 0x3E: "<d", 0x3B: "<f"}
        if t == 0x1F:
            return None
        if t in fixed:
            return self.unpack(fixed[t])
        if t == 0x3D:
            return decode_datetime(self.take(8))
        if t in (0x26, 0x68, 0x6D, 0x6F, 0x24):  # INTN, BITN, FLTN, DATETIMN, GUID
            self.unpack("<B")
            n = self.unpack("<B")
            raw = self.take(n)
            if n == 0:
                return None
            if t == 0x68:
                return bool(raw[0])
            if t == 0x6F:
                return decode_datetime(raw)
            if t == 0x6D:
                return struct.unpack("<d" if n == 8 else "<f", raw)[0]
            if t == 0x24:
                return raw.hex()
            return int.from_bytes(raw, "little", signed=True)
        if t in (0xE7, 0xEF, 0xA7, 0xAF, 0xA5, 0xAD):  # n/var/char, var/binary
            maxlen = self.unpack("<H")
            if t in (0xE7, 0xEF, 0xA7, 0xAF):
                self.take(5)
            if maxlen == 0xFFFF:
                raw = self.plp()
            else:
                n = self.unpack("<H")
                raw = None if n == 0xFFFF else self.take(n)
            return decode_bytes(t, raw)
        if t in (0x22, 0x23, 0x63):  # image, text, ntext
            self.unpack("<I")
            if t != 0x22:
                self.take(5)
            n = self.unpack("<i")
            return decode_bytes(t, None if n == -1 else self.take(n))
        raise SqlError(8016, "The incoming TDS RPC protocol stream is incorrect: type 0x%02X is "
                       "not supported here." % t)


def decode_bytes(t, raw):
    if raw is None:
        return None
    if t in (0xE7, 0xEF, 0x63):
        return raw.decode("utf-16-le")
    if t in (0xA7, 0xAF, 0x23):
        return raw.decode("latin-1")
    return bytes(raw)


def decode_datetime(raw):
    days, ticks = struct.unpack("<iI", raw)
    return datetime.datetime(1900, 1, 1) + datetime.timedelta(days=days, seconds=ticks / 300)


class TdsHandler(socketserver.BaseRequestHandler):
    server_state = None

    def setup(self):
        self.packet_size = 4096
        self.session = None

    def read_message(self):
        kind, data = None, b""
        while True:
            header = self.recv_exact(8)
            if header is None:
                return None, None
            kind, status, length = struct.unpack(">BBH", header[:4])
            data += self.recv_exact(length - 8) or b""
            if status & 0x01:
                return kind, data

    def recv_exact(self, n):
        buf = b""
        while len(buf) < n:
            chunk = self.request.recv(n - len(buf))
            if not chunk:
                return None
            buf += chunk
        return buf

    def send_message(self, payload, kind=0x04):
        size = self.packet_size - 8
        chunks = [payload[i:i + size] for i in range(0, len(payload), size)] or [b""]
        for i, chunk in enumerate(chunks):
            status = 0x01 if i == len(chunks) - 1 else 0x00
            self.request.sendall(struct.pack(">BBHHBB", kind, status, len(chunk) + 8, 0, i + 1 & 0xFF, 0) + chunk)

    def handle(self):
        while True:
            kind, data = self.read_message()
            if kind is None:
                return
            if kind == 0x12:
                self.prelogin()
            elif kind == 0x10:
                if not self.login(data):
                    return
            elif kind == 0x01:
                self.batch(data)
            elif kind == 0x03:
                self.rpc(data)
            elif kind == 0x06:
                self.send_message(done(DONE, DONE_ATTN))
            else:
                self.send_message(error_token(SqlError(4002, "The incoming tabular data stream "
                                  "(TDS) protocol stream is incorrect."), self.server_state.name) +
                                  done(DONE, DONE_ERROR))

    def prelogin(self):
        options = [(0x00, bytes([15, 0, 0x07, 0xD0, 0, 0])),  # version 15.0.2000
                   (0x01, b"\x02"),                            # encryption not supported
                   (0x02, b"\x00"), (0x03, b""), (0x04, b"\x00")]
        offset = len(options) * 5 + 1
        head, body = b"", b""
        for token, value in options:
            head += struct.pack(">BHH", token, offset + len(body), len(value))
            body += value
        self.send_message(head + b"\xff" + body)

    def login(self, data):
        self.packet_size = min(max(struct.unpack_from("<I", data, 8)[0], 512), 32767)

        def field(offset, password=False):
            start, chars = struct.unpack_from("<HH", data, offset)
            raw = data[start:start + chars * 2]
            if password:
                raw = bytes((((b ^ 0xA5) & 0x0F) << 4) | ((b ^ 0xA5) >> 4) for b in raw)
            return raw.decode("utf-16-le")
        user, password, database = field(40), field(44, True), field(68)
        state = self.server_state
        try:
            with LOCK:
                self.session = state.login(user, password, database)
        except SqlError as err:
            self.send_message(error_token(err, state.name) + done(DONE, DONE_ERROR))
            return False
        db = self.session.database
        out = env_change(1, b_varchar(db), b_varchar("master"))
        out += env_change(7, struct.pack("<B", 5) + COLLATION)
        out += env_change(4, b_varchar(str(self.packet_size)), b_varchar("4096"))
        ack = (struct.pack("<B", 1) + bytes([0x74, 0x00, 0x00, 0x04]) + b_varchar("Microsoft SQL Server") +
               bytes([15, 0, 0x07, 0xD0]))
        out += struct.pack("<BH", 0xAD, len(ack)) + ack
        self.send_message(out + done(DONE, 0))
        return True

    @staticmethod
    def skip_headers(data):
        return data[struct.unpack_from("<I", data, 0)[0]:] if len(data) >= 4 else data

    def run(self, results, final_token, proc=False):
        """Sends the results of a batch or call (a generator of Result, run here); an error ends
        it with an error token."""
        out = b""
        old_db = self.session.database
        statement_done = DONEINPROC if proc else DONE
        try:
            with LOCK:
                for result in results:
                    if result.columns is not None:
                        out += result_set(result) + done(statement_done, DONE_MORE, len(result.rows))
                    else:
                        out += done(statement_done, DONE_MORE, result.count)
            if self.session.database != old_db:
                out += env_change(1, b_varchar(self.session.database), b_varchar(old_db))
            if proc:
                out += struct.pack("<Bi", 0x79, 0)
            out += done(final_token, 0)
        except Exception as err:
            if not isinstance(err, SqlError):  # a fault of this stand-in reaches the client as an error
                err = SqlError(50000, "%s: %s" % (type(err).__name__, err))
            out += error_token(err, self.server_state.name) + done(final_token, DONE_ERROR)
        self.send_message(out)

    def batch(self, data):
        self.run(self.session.execute(self.skip_headers(data).decode("utf-16-le")), DONE)

    def rpc(self, data):
        r = Reader(self.skip_headers(data))
        n = r.unpack("<H")
        name = {10: "sp_executesql"}.get(r.unpack("<H")) if n == 0xFFFF else r.text(n)
        r.unpack("<H")
        params, positional = {}, []
        try:
            while r.pos < len(r.data):
                pname = r.text(r.unpack("<B"))
                r.unpack("<B")
                value = r.param_value()
                if pname:
                    params[pname.lstrip("@").lower()] = value
                else:
                    positional.append(value)
        except SqlError as err:
            self.send_message(error_token(err, self.server_state.name) + done(DONEPROC, DONE_ERROR))
            return
        if (name or "").lower() == "sp_executesql":
            stmt = positional[0] if positional else params.pop("stmt", "")
            self.run(self.session.execute(stmt, params), DONEPROC, proc=True)
        else:
            self.run(self.session.call(name, positional, params), DONEPROC, proc=True)


class UdpBrowser(socketserver.BaseRequestHandler):
    """SQL Server Resolution Protocol: CLNT_UCAST_INST answered with this instance's port."""
    server_state = None
    tcp_port = 0

    def handle(self):
        data, sock = self.request
        state = self.server_state
        if data[:1] != b"\x04" or data[1:].rstrip(b"\x00").decode("ascii", "replace").lower() != state.instance.lower():
            return
        text = "ServerName;%s;InstanceName;%s;IsClustered;No;Version;15.0.2000.5;tcp;%d;;" % (
            state.name.upper(), state.instance.upper(), self.tcp_port)
        sock.sendto(b"\x05" + struct.pack("<H", len(text)) + text.encode("ascii"), self.client_address)


class ThreadingTcp(socketserver.ThreadingTCPServer):
    daemon_threads = True
    allow_reuse_address = True


def create_database(path, script):
    """Runs a T-SQL script into a new database file, as a database that can be attached."""
    if os.path.exists(path):
        os.remove(path)
    session = Session(None, "")
    session.database, session.db = os.path.basename(path), open_db(path)
    with open(script, encoding="utf-8-sig") as f:
        for batch in split_go(f.read()):
            for _ in session.execute(batch):
                pass
    session.db.close()


def main():
    parser = argparse.ArgumentParser(description="Stand-in for the SQL Server instance FileStore.")
    parser.add_argument("--data", help="data folder: master.json and the logins and databases")
    parser.add_argument("--port", type=int, default=14330, help="TCP port of the instance")
    parser.add_argument("--instance", default="FileStore")
    parser.add_argument("--create", nargs=2, metavar=("FILE", "SCRIPT"),
                        help="make a database file from a T-SQL script and exit")
    args = parser.parse_args()
    if args.create:
        try:
            create_database(*args.create)
        except SqlError as err:
            sys.exit("%s: %s" % (args.create[1], err.message))
        return
    if not args.data:
        parser.error("--data is needed to serve")
    host = socket.gethostname()
    state = Server(args.data, host, args.instance)
    TdsHandler.server_state = UdpBrowser.server_state = state
    UdpBrowser.tcp_port = args.port
    addresses = host_addresses(host)
    servers = []
    for address in addresses:
        servers.append(ThreadingTcp((address, args.port), TdsHandler))
        servers.append(socketserver.ThreadingUDPServer((address, 1434), UdpBrowser))
    for server in servers:
        threading.Thread(target=server.serve_forever, daemon=True).start()
    print("serving %s\\%s on %s, TCP port %d, data in %s" % (
        host, args.instance, ", ".join(addresses), args.port, args.data), flush=True)
    try:
        threading.Event().wait()
    except KeyboardInterrupt:
        pass


def host_addresses(host):
    """The addresses this machine's name resolves to: by the resolver, and, as Mono resolves
    the machine's own name, the IPv4 addresses of its interfaces."""
    addresses = {info[4][0] for info in socket.getaddrinfo(host, None, socket.AF_INET)}
    probe = socket.socket(socket.AF_INET, socket.SOCK_DGRAM)
    for _, name in socket.if_nameindex():
        try:
            request = struct.pack("256s", name[:15].encode())
            addresses.add(socket.inet_ntoa(fcntl.ioctl(probe.fileno(), 0x8915, request)[20:24]))  # SIOCGIFADDR
        except OSError:
            pass
    probe.close()
    return sorted(addresses)


if __name__ == "__main__":
    main()
