#!/usr/bin/env python3
"""Stand-in for the printing system's server and its three POS devices (the receipt printer and the two
customer displays). libcups reaches it through CUPS_SERVER=127.0.0.1:PORT. It presents the printers by
their exact names, takes each job and keeps its document (PostScript) in SPOOL_DIR as JOBID.ps with its
place in the queue until the job is cancelled, lists the queued jobs and cancels them.

Usage: python3 stubs/printserver.py PORT SPOOL_DIR
"""
import http.server
import os
import struct
import sys
import threading
import urllib.parse

PRINTERS = ["EPSON TM-T88V Receipt", "EPSON DM-D50X 32x4", "EPSON DM-D Display"]
jobs = {}  # job id -> printer name, in queue order
lock = threading.Lock()
SPOOL = sys.argv[2] if len(sys.argv) > 2 else "."


def parse(body):
    """Splits an IPP request into operation, request id, attributes (name -> first value) and data."""
    op, request_id = struct.unpack(">HI", body[2:8])
    attrs, pos, name = {}, 8, None
    while body[pos] != 0x03:
        tag = body[pos]
        pos += 1
        if tag < 0x10:
            continue
        n, = struct.unpack(">H", body[pos:pos + 2])
        name = body[pos + 2:pos + 2 + n].decode() if n else name
        pos += 2 + n
        v, = struct.unpack(">H", body[pos:pos + 2])
        value = body[pos + 2:pos + 2 + v]
        pos += 2 + v
        attrs.setdefault(name, struct.unpack(">i", value)[0] if tag in (0x21, 0x23) else value.decode())
    return op, request_id, attrs, body[pos + 1:]


def attr(tag, name, value):
    if isinstance(value, int):
        value = struct.pack(">i", value)
    else:
        value = value.encode()
    return bytes([tag]) + struct.pack(">H", len(name)) + name.encode() + struct.pack(">H", len(value)) + value


def answer(request_id, status=0, groups=()):
    out = struct.pack(">BBHI", 2, 0, status, request_id) + b"\x01"
    out += attr(0x47, "attributes-charset", "utf-8") + attr(0x48, "attributes-natural-language", "en")
    for tag, attributes in groups:
        out += bytes([tag]) + b"".join(attributes)
    return out + b"\x03"


def printer_name(attrs):
    uri = attrs.get("printer-uri", attrs.get("job-uri", ""))
    return urllib.parse.unquote(uri.rsplit("/printers/", 1)[-1]) if "/printers/" in uri else None


class Handler(http.server.BaseHTTPRequestHandler):
    protocol_version = "HTTP/1.1"

    def read_body(self):
        if self.headers.get("Transfer-Encoding", "").lower() != "chunked":
            return self.rfile.read(int(self.headers.get("Content-Length", 0)))
        body = b""
        while True:
            size = int(self.rfile.readline().split(b";")[0], 16)
            body += self.rfile.read(size)
            self.rfile.readline()
            if size == 0:
                return body

    def send(self, code, body=b"", kind="application/ipp"):
        self.send_response(code)
        self.send_header("Content-Type", kind)
        self.send_header("Content-Length", str(len(body)))
        self.end_headers()
        self.wfile.write(body)

    def do_GET(self):
        self.send(404, kind="text/plain")

    def do_POST(self):
        op, request_id, attrs, data = parse(self.read_body())
        base = "ipp://" + self.headers.get("Host", "localhost") + "/printers/"
        name = printer_name(attrs)
        if op == 0x4002 or (op == 0x000B and name in PRINTERS):  # CUPS-Get-Printers, Get-Printer-Attributes
            listed = PRINTERS if op == 0x4002 else [name]
            self.send(200, answer(request_id, 0, [(0x04, [
                attr(0x42, "printer-name", p), attr(0x45, "printer-uri-supported", base + urllib.parse.quote(p)),
                attr(0x21, "printer-type", 0)]) for p in listed]))
        elif op == 0x0005 and name in PRINTERS:  # Create-Job
            with lock:
                job_id = max(jobs, default=0) + 1
                jobs[job_id] = name
                open(os.path.join(SPOOL, "%d.ps" % job_id), "wb").close()
            self.send(200, answer(request_id, 0, [(0x02, [attr(0x21, "job-id", job_id)])]))
        elif op == 0x0006 and attrs.get("job-id") in jobs:  # Send-Document
            with open(os.path.join(SPOOL, "%d.ps" % attrs["job-id"]), "ab") as document:
                document.write(data)
            self.send(200, answer(request_id, 0, [(0x02, [attr(0x21, "job-id", attrs["job-id"])])]))
        elif op == 0x000A:  # Get-Jobs: every queued job, of one printer or of all
            with lock:
                listed = [(j, p) for j, p in sorted(jobs.items()) if name in (None, p)]
            self.send(200, answer(request_id, 0, [(0x02, [
                attr(0x21, "job-id", j), attr(0x45, "job-printer-uri", base + p)]) for j, p in listed]))
        elif op == 0x0008:  # Cancel-Job
            job_id = attrs.get("job-id", int(attrs.get("job-uri", "/0").rsplit("/", 1)[-1]))
            with lock:
                found = jobs.pop(job_id, None) is not None
            if found:
                os.remove(os.path.join(SPOOL, "%d.ps" % job_id))
            self.send(200, answer(request_id, 0 if found else 0x0406))
        else:  # CUPS-Get-Default and unknown printers
            self.send(200, answer(request_id, 0x0406))


if __name__ == "__main__":
    os.makedirs(SPOOL, exist_ok=True)
    http.server.ThreadingHTTPServer(("127.0.0.1", int(sys.argv[1])), Handler).serve_forever()
