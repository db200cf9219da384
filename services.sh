#!/usr/bin/env bash
# Installs what the program and its tests need, starts MariaDB with the cs2002 database and the
# FTP stand-in for the call center's server (uploads land in ftp-inbox/). Safe to run again.
set -eu
cd "$(dirname "$0")"

packages="mono-devel libmono-system-windows-forms4.0-cil libmono-i18n-cjk4.0-cil libmono-system-management4.0-cil xvfb xauth mariadb-server python3-pyftpdlib python3-openssl"
if ! dpkg -s $packages >/dev/null 2>&1; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y $packages
fi

service mariadb start
sed "s/sn2026/sn$(date -d yesterday +%Y)/" db/cs2002.sql | mariadb -uroot
mariadb -uroot -e "CREATE USER IF NOT EXISTS 'csuser'@'%' IDENTIFIED BY 'YOUR_DB_PASSWORD';
GRANT ALL ON cs2002.* TO 'csuser'@'%';"

# Restarted each time, so that it writes into this checkout's ftp-inbox/. It takes only FTP over
# TLS, with a certificate for localhost that Mono trusts for this user. Its subject is new each
# time, as cert-sync drops a certificate that replaces another of the same subject.
[ -f ftp-tls.pem ] || openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj "/CN=localhost/O=$(date +%s%N)" \
    -addext subjectAltName=DNS:localhost -keyout ftp-tls.key -out ftp-tls.pem 2>/dev/null
cert-sync --user ftp-tls.pem >/dev/null
pkill -f pyftpdlib && while pgrep -f pyftpdlib >/dev/null; do sleep 0.1; done
mkdir -p ftp-inbox
nohup /usr/bin/python3 -c "
from pyftpdlib.authorizers import DummyAuthorizer
from pyftpdlib.handlers import TLS_FTPHandler as handler
from pyftpdlib.servers import FTPServer
handler.authorizer = DummyAuthorizer()
handler.authorizer.add_user('YOUR_FTP_USER', 'YOUR_FTP_PASSWORD', '$PWD/ftp-inbox', perm='elrw')
handler.certfile, handler.keyfile = '$PWD/ftp-tls.pem', '$PWD/ftp-tls.key'
handler.tls_control_required = handler.tls_data_required = True
FTPServer(('127.0.0.1', 2121), handler).serve_forever()" >/tmp/cspCallCenter-ftp.log 2>&1 &
for _ in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/2121) 2>/dev/null && break; sleep 0.2; done
