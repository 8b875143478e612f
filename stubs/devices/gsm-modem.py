#!/usr/bin/env python3
# Stand-in for a GSM modem: talks on stdin/stdout (socat joins them to a pseudo-terminal), answers the AT dialogue of clsSMSCom.SendSmsAT (AT, AT+CMGF=1, AT+CMGS="number", text ending in Ctrl-Z) and keeps each message in a file <n>.txt in SMS_DIR (first line the number, then the text).
import os, sys

sms_dir = os.environ.get("SMS_DIR", "/var/lib/lanletra-stubs/devices/sms")
os.makedirs(sms_dir, exist_ok=True)

def reply(s):
    os.write(1, s.encode())

buf = b""
number = None          # set while the modem takes the text of a message
text_mode = False
while True:
    data = os.read(0, 1024)
    if not data:
        break
    buf += data
    while buf:
        if number is not None:
            end = buf.find(b"\x1a")
            if end < 0:
                break
            text, buf = buf[:end], buf[end + 1:]
            n = len([f for f in os.listdir(sms_dir) if f.endswith(".txt")]) + 1
            with open(os.path.join(sms_dir, "%d.txt" % n), "wb") as f:
                f.write(number.encode() + b"\n" + text)
            reply("\r\n+CMGS: %d\r\n\r\nOK\r\n" % n)
            number = None
            continue
        ends = [p for p in (buf.find(b"\r"), buf.find(b"\n")) if p >= 0]
        if not ends:
            break
        i = min(ends)
        cmd, buf = buf[:i].strip().decode("latin-1"), buf[i + 1:]
        if buf[:1] == b"\n":  # the LF of a CR LF ends the same command
            buf = buf[1:]
        if not cmd:
            continue
        u = cmd.upper()
        if u == "AT":
            reply("\r\nOK\r\n")
        elif u.startswith("AT+CMGF="):
            text_mode = u.endswith("=1")
            reply("\r\nOK\r\n")
        elif u.startswith("AT+CMGS=") and text_mode:
            number = cmd[8:].strip().strip('"')
            reply("\r\n> ")
        else:
            reply("\r\nERROR\r\n")
