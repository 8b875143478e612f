#!/bin/bash
# Stand-in starter for the devices: the distance sensor and the GSM modem on pseudo-terminals (socat; Mono's System.dll is pointed at devices/ptyserial.c so SerialPort can open them), and Debian's CUPS with a PDF printer "PDF" (cups-pdf, files in /var/spool/cups-pdf/<user>); installs what is missing (Debian, as root); idempotent.
set -e
HERE="$(cd "$(dirname "$0")" && pwd)"
DEV=/var/lib/lanletra-stubs/devices
# Mono lists /dev/ttyS*, ttyUSB*, ttyACM* as serial ports: the pseudo-terminals get such names.
DIST_PORT=${DIST_PORT:-/dev/ttyUSB90}
MODEM_PORT=${MODEM_PORT:-/dev/ttyACM90}
export DEBIAN_FRONTEND=noninteractive

pkgs="socat cups cups-client cups-bsd cups-pdf python3 gcc libc6-dev"
missing=""
for p in $pkgs; do dpkg -s "$p" >/dev/null 2>&1 || missing="$missing $p"; done
if [ -n "$missing" ]; then
  apt-get update -qq
  apt-get install -y -qq $missing >/dev/null
fi

mkdir -p "$DEV/sms"
[ -f "$DEV/distance_mm" ] || echo 450 > "$DEV/distance_mm"

# start_pty NAME LINK SCRIPT: one socat per device, its pid in $DEV/NAME.pid
start_pty() {
  local pidf="$DEV/$1.pid"
  if [ -f "$pidf" ] && kill -0 "$(cat "$pidf")" 2>/dev/null && [ -e "$2" ]; then return; fi
  rm -f "$2"
  DIST_FILE="$DEV/distance_mm" SMS_DIR="$DEV/sms" \
    setsid socat PTY,link="$2",raw,echo=0,mode=666 EXEC:"python3 $HERE/devices/$3" >/dev/null 2>&1 < /dev/null &
  echo $! > "$pidf"
  for i in $(seq 1 20); do [ -e "$2" ] && break; sleep 0.2; done
}
# Mono's SerialPort cannot open a pseudo-terminal (no modem lines): System.dll's MonoPosixHelper
# is mapped to a small library that lets set_signal pass there (devices/ptyserial.c).
SHIM="$DEV/libptyserial.so"
if [ ! -f "$SHIM" ] || [ "$HERE/devices/ptyserial.c" -nt "$SHIM" ]; then
  gcc -shared -fPIC -O2 -o "$SHIM" "$HERE/devices/ptyserial.c" -Wl,--no-as-needed -L/usr/lib -l:libMonoPosixHelper.so -ldl
fi
for d in /usr/lib/mono/gac/System/4.0.0.0__*/; do
  printf '<configuration>\n\t<dllmap dll="MonoPosixHelper" target="%s" os="linux"/>\n</configuration>\n' "$SHIM" > "$d/System.dll.config"
done

start_pty distance "$DIST_PORT" distance-sensor.py
start_pty modem "$MODEM_PORT" gsm-modem.py

# Printer: CUPS with the PDF printer as default; a job leaves a PDF in /var/spool/cups-pdf/<user>.
sed -i 's|^#\?Out .*|Out /var/spool/cups-pdf/${USER}|' /etc/cups/cups-pdf.conf
pidof cupsd >/dev/null || cupsd
for i in $(seq 1 30); do lpstat -r 2>/dev/null | grep -q "is running" && break; sleep 0.5; done
if ! lpstat -p PDF >/dev/null 2>&1; then
  lpadmin -p PDF -E -v cups-pdf:/ -P /usr/share/ppd/cups-pdf/CUPS-PDF_noopt.ppd
fi
cupsenable PDF; cupsaccept PDF
lpadmin -d PDF

echo "devices: distance sensor $DIST_PORT (mm in $DEV/distance_mm), GSM modem $MODEM_PORT (messages in $DEV/sms), printer PDF (/var/spool/cups-pdf/<user>)"
