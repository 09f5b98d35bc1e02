#!/bin/bash
# Brings up a local mail host for the tests, on 127.0.0.1 only:
#   SMTP  (MAIL_SMTP_PORT, 2525): a small server on Debian's python3-aiosmtpd that delivers each message into the
#         Maildir of the local user named by the recipient's local part (unknown users are refused with 550);
#         AUTH PLAIN, LOGIN and CRAM-MD5 are offered (not required) and checked against the users below.
#   POP3  (MAIL_POP3_PORT, 1110) and IMAP (MAIL_IMAP_PORT, 1143): Debian's dovecot (dovecot-pop3d, dovecot-imapd)
#         reading the same Maildirs; plain text, USER/PASS, LOGIN, PLAIN, CRAM-MD5 and APOP.
#   TLS:  STARTTLS on those three ports, and TLS from the first byte on MAIL_SMTPS_PORT, MAIL_POP3S_PORT and
#         MAIL_IMAPS_PORT (each by default the plain port + 1: 2526, 1111, 1144), with a certificate for
#         localhost/127.0.0.1 made once in .run/mail-tls and added to the user's Mono trust store (cert-sync --user),
#         so Mono programs run by this user trust it.
#         Mono checks the host name, so TLS clients connect to "localhost".
# Users (MAIL_USERS, "user:password ..."): mailtest:mailtest-pw and mailtest2:mailtest2-pw.
# Every start stops this tree's previous instance and empties the mailboxes; when another tree's instance
# already serves the ports, that one is used. "mail-up.sh stop" only stops.
# Files under MAIL_RUN (<repo>/.run/mail). Needs root (dovecot). Installs the packages when missing.
set -e
ROOT=$(cd "$(dirname "$0")/.." && pwd)
RUN=${MAIL_RUN:-$ROOT/.run/mail}
SMTP_PORT=${MAIL_SMTP_PORT:-2525}
POP3_PORT=${MAIL_POP3_PORT:-1110}
IMAP_PORT=${MAIL_IMAP_PORT:-1143}
SMTPS_PORT=${MAIL_SMTPS_PORT:-$((SMTP_PORT + 1))}
POP3S_PORT=${MAIL_POP3S_PORT:-$((POP3_PORT + 1))}
IMAPS_PORT=${MAIL_IMAPS_PORT:-$((IMAP_PORT + 1))}
USERS=${MAIL_USERS:-"mailtest:mailtest-pw mailtest2:mailtest2-pw"}
PY=/usr/bin/python3

port_open() { (exec 3<>/dev/tcp/127.0.0.1/$1) 2>/dev/null; }

stop_all() {
  if [ -f "$RUN/smtp.pid" ]; then kill "$(cat "$RUN/smtp.pid")" 2>/dev/null || true; rm -f "$RUN/smtp.pid"; fi
  if [ -f "$RUN/dovecot.conf" ] && [ -f "$RUN/base/master.pid" ]; then
    dovecot -c "$RUN/dovecot.conf" stop 2>/dev/null || true
  fi
  for i in $(seq 1 40); do
    if ! port_open "$SMTP_PORT" && ! port_open "$POP3_PORT" && ! port_open "$IMAP_PORT" && ! port_open "$SMTPS_PORT"; then return 0; fi
    sleep 0.25
  done
}

if [ "${1:-}" = stop ]; then stop_all; exit 0; fi

if [ ! -x /usr/sbin/dovecot ] || [ ! -x /usr/lib/dovecot/pop3 ] || [ ! -x /usr/lib/dovecot/imap ] || \
   ! $PY -c "import aiosmtpd" 2>/dev/null; then
  DEBIAN_FRONTEND=noninteractive apt-get install -y -q dovecot-pop3d dovecot-imapd python3-aiosmtpd >/dev/null
fi

mkdir -p "$RUN"
stop_all
if port_open "$SMTP_PORT" && port_open "$POP3_PORT" && port_open "$IMAP_PORT"; then
  echo "mail-up: the ports are served by another instance (another work tree); using it"; exit 0
fi
rm -rf "$RUN/mail" "$RUN/base"
mkdir -p "$RUN/mail" "$RUN/base"

: > "$RUN/users"
for up in $USERS; do
  u=${up%%:*}; p=${up#*:}
  echo "$u:{PLAIN}$p" >> "$RUN/users"
  mkdir -p "$RUN/mail/$u/Maildir/cur" "$RUN/mail/$u/Maildir/new" "$RUN/mail/$u/Maildir/tmp"
done
chown -R mail:mail "$RUN/mail"
chmod 640 "$RUN/users"; chown root:dovecot "$RUN/users"

TLS=$ROOT/.run/mail-tls   # one certificate for every instance of this checkout: the trust store keeps one per name
if [ ! -f "$TLS/cert.pem" ] || [ ! -f "$TLS/key.pem" ]; then
  mkdir -p "$TLS"
  openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj "/CN=localhost" -keyout "$TLS/key.pem" -out "$TLS/cert.pem" \
    -addext "subjectAltName=DNS:localhost,IP:127.0.0.1" -addext "basicConstraints=critical,CA:TRUE" \
    -addext "keyUsage=digitalSignature,keyEncipherment,keyCertSign" -addext "extendedKeyUsage=serverAuth" 2>/dev/null
  chmod 600 "$TLS/key.pem"
fi
cert-sync --user "$TLS/cert.pem" >/dev/null 2>&1 || true
rm -rf "$RUN/tls"; ln -s "$TLS" "$RUN/tls"

cat > "$RUN/dovecot.conf" <<EOF
protocols = pop3 imap
listen = 127.0.0.1
base_dir = $RUN/base
instance_name = belrolor-mail
log_path = $RUN/dovecot.log
ssl = yes
ssl_cert = <$TLS/cert.pem
ssl_key = <$TLS/key.pem
disable_plaintext_auth = no
auth_mechanisms = plain login cram-md5 apop
first_valid_uid = 8
mail_location = maildir:$RUN/mail/%u/Maildir
pop3_uidl_format = %08Xu%08Xv
passdb {
  driver = passwd-file
  args = scheme=PLAIN username_format=%u $RUN/users
}
userdb {
  driver = static
  args = uid=mail gid=mail home=$RUN/mail/%u
}
service imap-login {
  inet_listener imap {
    address = 127.0.0.1
    port = $IMAP_PORT
  }
  inet_listener imaps {
    address = 127.0.0.1
    port = $IMAPS_PORT
    ssl = yes
  }
}
service pop3-login {
  inet_listener pop3 {
    address = 127.0.0.1
    port = $POP3_PORT
  }
  inet_listener pop3s {
    address = 127.0.0.1
    port = $POP3S_PORT
    ssl = yes
  }
}
EOF
dovecot -c "$RUN/dovecot.conf" </dev/null >>"$RUN/dovecot-start.log" 2>&1 || { cat "$RUN/dovecot-start.log"; exit 1; }

cat > "$RUN/smtp.py" <<'EOF'
# Local SMTP server for the tests: delivers into the users' Maildirs (see scripts/mail-up.sh).
import asyncio, hmac, os, pwd, secrets, sys, mailbox, signal, ssl
from aiosmtpd.controller import Controller
from aiosmtpd.smtp import AuthResult, LoginPassword

run, port, tls_port = sys.argv[1], int(sys.argv[2]), int(sys.argv[3])
tls = ssl.create_default_context(ssl.Purpose.CLIENT_AUTH)
tls.load_cert_chain(os.path.join(run, "tls", "cert.pem"), os.path.join(run, "tls", "key.pem"))
users = {}
for line in open(os.path.join(run, "users")):
    u, p = line.rstrip("\n").split(":", 1)
    users[u] = p.replace("{PLAIN}", "", 1)
mail = pwd.getpwnam("mail")

def authenticator(server, session, envelope, mechanism, auth_data):
    ok = isinstance(auth_data, LoginPassword) and \
        users.get(auth_data.login.decode()) == auth_data.password.decode()
    return AuthResult(success=ok, handled=False)

class Handler:
    async def handle_RCPT(self, server, session, envelope, address, rcpt_options):
        if address.split("@")[0] not in users:
            return "550 5.1.1 No such user here"
        envelope.rcpt_tos.append(address)
        return "250 OK"

    async def handle_DATA(self, server, session, envelope):
        for rcpt in envelope.rcpt_tos:
            md = os.path.join(run, "mail", rcpt.split("@")[0], "Maildir")
            key = mailbox.Maildir(md, create=False).add(envelope.original_content)
            os.chown(os.path.join(md, "new", key), mail.pw_uid, mail.pw_gid)
        return "250 Message accepted for delivery"

    async def auth_CRAM__MD5(self, server, args):
        challenge = "<%s@localhost>" % secrets.token_hex(8)
        answer = await server.challenge_auth(challenge)
        if not isinstance(answer, bytes) or b" " not in answer:
            return AuthResult(success=False, handled=False)
        user, digest = answer.decode().rsplit(" ", 1)
        pw = users.get(user)
        ok = pw is not None and hmac.compare_digest(
            hmac.new(pw.encode(), challenge.encode(), "md5").hexdigest(), digest)
        return AuthResult(success=ok, handled=False, auth_data=LoginPassword(user.encode(), b""))

common = dict(authenticator=authenticator, auth_required=False, auth_require_tls=False, server_hostname="localhost")
ctls = [Controller(Handler(), hostname="127.0.0.1", port=port, tls_context=tls, require_starttls=False, **common),
        Controller(Handler(), hostname="127.0.0.1", port=tls_port, ssl_context=tls, **common)]
for c in ctls:
    c.start()
signal.sigwait({signal.SIGTERM, signal.SIGINT})
for c in ctls:
    c.stop()
EOF
nohup $PY "$RUN/smtp.py" "$RUN" "$SMTP_PORT" "$SMTPS_PORT" </dev/null >"$RUN/smtp.log" 2>&1 &
echo $! > "$RUN/smtp.pid"

for i in $(seq 1 80); do
  if port_open "$SMTP_PORT" && port_open "$POP3_PORT" && port_open "$IMAP_PORT" && port_open "$SMTPS_PORT" && \
     port_open "$POP3S_PORT" && port_open "$IMAPS_PORT"; then exit 0; fi
  if ! kill -0 "$(cat "$RUN/smtp.pid")" 2>/dev/null; then cat "$RUN/smtp.log"; exit 1; fi
  sleep 0.25
done
echo "mail host did not come up"; cat "$RUN/smtp.log" "$RUN/dovecot.log" 2>/dev/null; exit 1
