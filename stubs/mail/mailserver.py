#!/usr/bin/python3
# Stand-in for the shop's mail server mail.vendor.example (SMTP on port 8889 with STARTTLS),
# which the program's Form1.sendmail reaches with System.Net.Mail.SmtpClient.
# It accepts only the shop's mail account: a mailfrom/password row of payroll_companyinfo2
# in the local SQL stand-in's SQLite file, read at each AUTH. Accepted mail goes to a Maildir.
# Usage: mailserver.py DB MAILDIR CERT KEY [HOST [PORT]]
import pathlib, signal, sqlite3, ssl, sys, warnings
from aiosmtpd.controller import Controller
from aiosmtpd.handlers import Mailbox
from aiosmtpd.smtp import AuthResult, LoginPassword

warnings.simplefilter("ignore", DeprecationWarning)  # ssl.TLSVersion.TLSv1 is deprecated, still needed
db, maildir, cert, key = sys.argv[1:5]
host = sys.argv[5] if len(sys.argv) > 5 else "127.0.0.3"
port = int(sys.argv[6]) if len(sys.argv) > 6 else 8889


def authenticator(server, session, envelope, mechanism, auth_data):
    if mechanism not in ("LOGIN", "PLAIN") or not isinstance(auth_data, LoginPassword):
        return AuthResult(success=False, handled=False)
    user = auth_data.login.decode("utf-8", "replace")
    password = auth_data.password.decode("utf-8", "replace")
    try:
        with sqlite3.connect(pathlib.Path(db).absolute().as_uri() + "?mode=ro", uri=True) as con:
            row = con.execute("SELECT 1 FROM payroll_companyinfo2 WHERE mailfrom = ? AND password = ?",
                              (user, password)).fetchone()
    except sqlite3.Error as e:
        print("auth: cannot read", db, e, flush=True)
        row = None
    print("auth", mechanism, user, "accepted" if row else "refused", flush=True)
    return AuthResult(success=row is not None, handled=False)


# Mono's TLS client needs the old cipher/protocol levels.
tls = ssl.SSLContext(ssl.PROTOCOL_TLS_SERVER)
tls.set_ciphers("DEFAULT:@SECLEVEL=0")
tls.minimum_version = ssl.TLSVersion.TLSv1
tls.load_cert_chain(cert, key)

controller = Controller(Mailbox(maildir), hostname=host, port=port, server_hostname="mail.vendor.example",
                        tls_context=tls, require_starttls=True, auth_required=True,
                        auth_require_tls=True, authenticator=authenticator)
controller.start()
print("listening on %s:%d, maildir %s, accounts from %s" % (host, port, maildir, db), flush=True)
signal.signal(signal.SIGTERM, lambda *a: sys.exit(0))
try:
    signal.pause()
finally:
    controller.stop()
