#!/bin/bash
# Stand-in starter: installs (Debian, as root) and starts the vendor web server (nginx + php-fpm) and the practice mail server (postfix + dovecot) on this machine; idempotent. Runs stubs/start-devices.sh too if it exists.
set -e
HERE="$(cd "$(dirname "$0")" && pwd)"
ROOT=/var/lib/lanletra-stubs
SSL=$ROOT/ssl
export DEBIAN_FRONTEND=noninteractive

pkgs="nginx php-fpm dovecot-imapd dovecot-lmtpd postfix openssl ca-certificates ca-certificates-mono"
missing=""
for p in $pkgs; do dpkg -s "$p" >/dev/null 2>&1 || missing="$missing $p"; done
if [ -n "$missing" ]; then
  echo "postfix postfix/main_mailer_type select Internet Site" | debconf-set-selections
  echo "postfix postfix/mailname string mail.praxis.example" | debconf-set-selections
  apt-get update -qq
  apt-get install -y -qq $missing >/dev/null
fi

# Host names of the stand-ins point at this machine.
for h in lanletra-primary.example lanletra-backup.example mail.praxis.example; do
  grep -qE "[[:space:]]$h([[:space:]]|\$)" /etc/hosts || echo "127.0.0.1 $h" >> /etc/hosts
done

# A local CA and one server certificate for all stand-in names, trusted by the system and by Mono.
mkdir -p "$SSL"
if [ ! -f "$SSL/server.crt" ]; then
  openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj "/CN=LANLETRA stand-in CA" \
    -keyout "$SSL/ca.key" -out "$SSL/ca.crt" 2>/dev/null
  openssl req -newkey rsa:2048 -nodes -subj "/CN=lanletra-primary.example" \
    -keyout "$SSL/server.key" -out "$SSL/server.csr" 2>/dev/null
  printf 'subjectAltName=DNS:lanletra-primary.example,DNS:lanletra-backup.example,DNS:mail.praxis.example\nextendedKeyUsage=serverAuth\n' > "$SSL/ext.cnf"
  openssl x509 -req -in "$SSL/server.csr" -CA "$SSL/ca.crt" -CAkey "$SSL/ca.key" -CAcreateserial \
    -days 3650 -extfile "$SSL/ext.cnf" -out "$SSL/server.crt" 2>/dev/null
  chmod 644 "$SSL/server.key"
fi
if ! cmp -s "$SSL/ca.crt" /usr/local/share/ca-certificates/lanletra-stub-ca.crt; then
  cp "$SSL/ca.crt" /usr/local/share/ca-certificates/lanletra-stub-ca.crt
  update-ca-certificates >/dev/null 2>&1
fi
cert-sync --quiet /etc/ssl/certs/ca-certificates.crt >/dev/null 2>&1 || cert-sync /etc/ssl/certs/ca-certificates.crt >/dev/null

# Web server: files under AMDDB/, upload scripts, licence endpoints that refuse.
mkdir -p "$ROOT/www" "$ROOT/cgi-bin"
cp -r "$HERE/web/www/." "$ROOT/www/"
cp "$HERE/web/cgi-bin/"*.php "$ROOT/cgi-bin/"
mkdir -p "$ROOT/www/AMDDB/pubkeys" "$ROOT/www/AMDDB/exams"
chown -R www-data:www-data "$ROOT/www/AMDDB/pubkeys" "$ROOT/www/AMDDB/exams"
PHPV=$(ls /etc/php | sort -V | tail -1)
PHPSOCK=/run/php/php$PHPV-fpm.sock
sed -e "s|@ROOT@|$ROOT|g" -e "s|@SSL@|$SSL|g" -e "s|@PHPSOCK@|$PHPSOCK|g" "$HERE/web/nginx-site.conf" > /etc/nginx/sites-available/lanletra-stubs
ln -sf /etc/nginx/sites-available/lanletra-stubs /etc/nginx/sites-enabled/lanletra-stubs
rm -f /etc/nginx/sites-enabled/default
service "php$PHPV-fpm" status >/dev/null 2>&1 || service "php$PHPV-fpm" start >/dev/null
nginx -t 2>/dev/null
if service nginx status >/dev/null 2>&1; then nginx -s reload 2>/dev/null; else service nginx start >/dev/null; fi

# Mail server: postfix takes mail for the stand-in domains and hands it to dovecot (LMTP); IMAP by dovecot.
getent group vmail >/dev/null || groupadd -r vmail
getent passwd vmail >/dev/null || useradd -r -g vmail -d "$ROOT/mail" -s /usr/sbin/nologin vmail
mkdir -p "$ROOT/mail"
cp "$HERE/mail/users" "$ROOT/mail/users"
chown -R vmail:vmail "$ROOT/mail"
sed -e "s|@ROOT@|$ROOT|g" -e "s|@SSL@|$SSL|g" "$HERE/mail/dovecot-lanletra.conf" > /etc/dovecot/conf.d/99-lanletra-stubs.conf
postconf -e "myhostname = mail.praxis.example" \
  "mydestination = localhost" \
  "virtual_mailbox_domains = praxis.example augenarzt.example patient.example support.example" \
  "virtual_transport = lmtp:unix:private/dovecot-lmtp" \
  "smtpd_tls_cert_file = $SSL/server.crt" "smtpd_tls_key_file = $SSL/server.key" \
  "smtpd_tls_security_level = may" \
  "smtpd_sasl_type = dovecot" "smtpd_sasl_path = private/auth" "smtpd_sasl_auth_enable = yes" \
  "smtpd_relay_restrictions = permit_mynetworks permit_sasl_authenticated defer_unauth_destination" \
  "inet_interfaces = all" "inet_protocols = ipv4"
if doveadm service status >/dev/null 2>&1 || pidof dovecot >/dev/null; then doveadm reload; else service dovecot start >/dev/null; fi
if postfix status >/dev/null 2>&1; then postfix reload >/dev/null 2>&1; else service postfix start >/dev/null; fi

# Wait until the services answer.
for i in $(seq 1 30); do
  (exec 3<>/dev/tcp/127.0.0.1/443 && exec 3<>/dev/tcp/127.0.0.1/143 && exec 3<>/dev/tcp/127.0.0.1/25) 2>/dev/null && break
  sleep 1
done

if [ -f "$HERE/start-devices.sh" ]; then bash "$HERE/start-devices.sh"; fi
echo "stubs: web https://lanletra-primary.example, mail mail.praxis.example (SMTP 25, IMAP 143/993)"
