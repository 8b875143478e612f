#!/usr/bin/env python3
# Stand-in for the viewing-distance sensor: talks on stdin/stdout (socat joins them to a pseudo-terminal), 9600 8N1 with CR LF lines: "ID?" -> "DIST-SENSOR 1", "D?" -> "D=<millimetres>"; the distance is read from the file named by DIST_FILE (default 450 mm).
import os, sys

dist_file = os.environ.get("DIST_FILE", "/var/lib/lanletra-stubs/devices/distance_mm")

def distance_mm():
    try:
        with open(dist_file) as f:
            return int(f.read().strip())
    except (OSError, ValueError):
        return 450

buf = b""
while True:
    data = os.read(0, 256)
    if not data:
        break
    buf += data
    while b"\n" in buf or b"\r" in buf:
        i = min(p for p in (buf.find(b"\r"), buf.find(b"\n")) if p >= 0)
        line, buf = buf[:i].strip().upper(), buf[i + 1:]
        if not line:
            continue
        if line == b"ID?":
            answer = "DIST-SENSOR 1"
        elif line == b"D?":
            answer = "D=%d" % distance_mm()
        else:
            answer = "ERR"
        os.write(1, (answer + "\r\n").encode())
