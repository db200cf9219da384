#!/usr/bin/env bash
# Installs what the program and its tests need, starts MariaDB with the cs2002 database and the
# FTP stand-in for the call center's server (uploads land in ftp-inbox/). Safe to run again.
set -eu
cd "$(dirname "$0")"

packages="mono-devel libmono-system-windows-forms4.0-cil libmono-i18n-cjk4.0-cil libmono-system-management4.0-cil xvfb xauth mariadb-server python3-pyftpdlib"
if ! dpkg -s $packages >/dev/null 2>&1; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y $packages
fi

service mariadb start
sed "s/sn2026/sn$(date -d yesterday +%Y)/" db/cs2002.sql | mariadb -uroot
mariadb -uroot -e "CREATE USER IF NOT EXISTS 'csuser'@'%' IDENTIFIED BY 'YOUR_DB_PASSWORD';
GRANT ALL ON cs2002.* TO 'csuser'@'%';"

# Restarted each time, so that it writes into this checkout's ftp-inbox/.
ftp="pyftpdlib -i 127.0.0.1 -p 2121"
pkill -f "$ftp" && while pgrep -f "$ftp" >/dev/null; do sleep 0.1; done
mkdir -p ftp-inbox
nohup /usr/bin/python3 -m $ftp -u YOUR_FTP_USER -P YOUR_FTP_PASSWORD -d "$PWD/ftp-inbox" -w >/tmp/cspCallCenter-ftp.log 2>&1 &
for _ in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/2121) 2>/dev/null && break; sleep 0.2; done
