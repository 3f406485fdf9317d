#!/bin/bash
# Sets up this Debian machine to run the program and its tests (run as root; idempotent):
# Debian packages, /etc/hosts names, a CA and the mail server's certificate, CUPS with the PDF
# queue, the two SQL Server stand-ins and the mail server stand-in, each started only if not running.
set -e
export DEBIAN_FRONTEND=noninteractive
ROOT=$(cd "$(dirname "$0")/.." && pwd)
STATE=${FILEUPLOAD_STATE:-/var/tmp/fileupload}
mkdir -p "$STATE"
listening() { timeout 2 bash -c "exec 3<>/dev/tcp/$1/$2" 2>/dev/null; }
wait_port() {
  for _ in $(seq 60); do listening "$1" "$2" && return 0; sleep 1; done
  echo "setup: nothing listens on $1:$2 (log: $3)" >&2; tail -5 "$3" >&2; return 1
}

# 1. Debian packages
PKGS="mono-complete xvfb xauth cups cups-client printer-driver-cups-pdf python3-aiosmtpd
      ca-certificates ca-certificates-mono openssl sqlite3 openbox"
if ! dpkg -s $PKGS >/dev/null 2>&1; then
  apt-get update -q </dev/null
  apt-get install -y -q $PKGS </dev/null
fi

# 2. Host names
addhost() {
  local ip=$1; shift
  for n in "$@"; do
    grep -Eq "^[[:space:]]*$ip([[:space:]].*)?[[:space:]]$n([[:space:]]|\$)" /etc/hosts || echo "$ip $n" >> /etc/hosts
  done
}
addhost 127.0.0.1 "$(hostname)" server2
addhost 127.0.0.2 SQL5109.site4now.net db.example sql.example remote-sql.example sql.remote.example sqlserver.example
addhost 127.0.0.3 mail.vendor.example

# 3. CA (trusted system-wide and by Mono) and the mail server's certificate
# Each state folder has its own CA, named after the folder, so that the CAs of several state
# folders on one machine are all trusted side by side (one subject would share one store file).
cd "$STATE"
CA_NAME="fileupload test CA $(basename "$STATE")"
CA_FILE=/usr/local/share/ca-certificates/fileupload-ca-$(basename "$STATE").crt
if ! openssl x509 -in ca.crt -noout -subject 2>/dev/null | grep -q "= $CA_NAME\$"; then
  openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj "/CN=$CA_NAME" \
    -keyout ca.key -out ca.crt 2>/dev/null
  rm -f mail.crt
fi
if [ ! -f mail.crt ]; then
  openssl req -newkey rsa:2048 -nodes -subj "/CN=mail.vendor.example" -keyout mail.key -out mail.csr 2>/dev/null
  printf 'subjectAltName=DNS:mail.vendor.example\nextendedKeyUsage=serverAuth\n' > mail.ext
  openssl x509 -req -in mail.csr -CA ca.crt -CAkey ca.key -CAcreateserial -days 3650 \
    -extfile mail.ext -out mail.crt 2>/dev/null
fi
if ! cmp -s ca.crt "$CA_FILE"; then
  cp ca.crt "$CA_FILE"
  update-ca-certificates >/dev/null 2>&1  # its hook from ca-certificates-mono runs cert-sync
fi
# make sure Mono's store has it even if the hook did not run
[ -f "/usr/share/.mono/new-certs/Trust/$(openssl x509 -in ca.crt -noout -subject_hash).0" ] \
  || cert-sync --quiet /etc/ssl/certs/ca-certificates.crt
cd "$ROOT"

# 4. CUPS with the cups-pdf queue PDF as default
lpstat -r 2>/dev/null | grep -q "is running" || cupsd
for _ in $(seq 30); do lpstat -r 2>/dev/null | grep -q "is running" && break; sleep 1; done
PPD=/usr/share/ppd/cups-pdf/CUPS-PDF_opt.ppd
[ -f "$PPD" ] || PPD=$(find /usr/share/ppd /usr/share/cups -name 'CUPS-PDF*.ppd*' 2>/dev/null | head -1)
lpstat -p PDF >/dev/null 2>&1 || lpadmin -p PDF -E -v cups-pdf:/ -P "$PPD"
lpstat -d 2>/dev/null | grep -q ": PDF$" || lpadmin -d PDF

# 5. SQL Server stand-ins: local on 127.0.0.1, online on 127.0.0.2
SQL=stubs/sqlserver/bin/Release/net48/sqlserver.exe
command -v dotnet >/dev/null || { echo "setup: the .NET SDK (dotnet) is needed to build the stand-ins" >&2; exit 1; }
dotnet build stubs/sqlserver/sqlserver.vbproj -c Release -v q -nologo >"$STATE/sqlserver-build.log" 2>&1 \
  || { tail -20 "$STATE/sqlserver-build.log" >&2; exit 1; }
# Mono resolves this machine's own name to its interface addresses, so the local one listens there too.
LOCAL=127.0.0.1$(for a in $(hostname -I); do case $a in *:*) ;; *) printf ",%s" "$a" ;; esac; done)
for s in "$LOCAL local" "127.0.0.2 online"; do
  set -- $s
  if ! listening "${1%%,*}" 1433; then
    # a database file older than the schema is made again
    [ src/schema.sql -nt "$STATE/$2.db" ] && rm -f "$STATE/$2.db" "$STATE/$2.db-wal" "$STATE/$2.db-shm"
    setsid nohup mono "$SQL" "$1" 1433 "$STATE/$2.db" src/schema.sql >"$STATE/sql-$2.log" 2>&1 </dev/null &
  fi
done
wait_port 127.0.0.1 1433 "$STATE/sql-local.log"
wait_port 127.0.0.2 1433 "$STATE/sql-online.log"

# 6. Mail server stand-in on 127.0.0.3:8889
if ! listening 127.0.0.3 8889; then
  setsid nohup /usr/bin/python3 stubs/mail/mailserver.py "$STATE/local.db" "$STATE/Maildir" \
    "$STATE/mail.crt" "$STATE/mail.key" 127.0.0.3 8889 >"$STATE/mail.log" 2>&1 </dev/null &
fi
wait_port 127.0.0.3 8889 "$STATE/mail.log"

# 7. Summary
echo "state folder: $STATE"
echo "running: cupsd (default printer $(lpstat -d | sed 's/.*: //')), SQL stand-ins 127.0.0.1:1433 ($STATE/local.db)" \
     "and 127.0.0.2:1433 ($STATE/online.db), mail 127.0.0.3:8889 (mail.vendor.example, $STATE/Maildir)"
