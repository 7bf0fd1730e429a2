#!/usr/bin/env bash
# Stand-ins for the two shops' FTP servers: Debian's python3-pyftpdlib, one server a shop on its own
# loopback address, with the user and password that glowna.vb names, writeable, serving the folders
# that the uploads name under ${FTP_ROOT:-/tmp/ftp}. The hosts file points the shops' names here.
set -eu
root=${FTP_ROOT:-/tmp/ftp}
grep -q ' ftp.shop-one.example' /etc/hosts || echo '127.0.0.1 ftp.shop-one.example' >> /etc/hosts
grep -q ' ftp.shop-two.example' /etc/hosts || echo '127.0.0.2 ftp.shop-two.example' >> /etc/hosts
mkdir -p "$root"/shop-one/import "$root"/shop-one/hurt/import "$root"/shop-one/8/import "$root"/shop-two/public_html/import
pkill -f 'pyftpdlib -i 127.0.0.[12] ' || true
/usr/bin/python3 -m pyftpdlib -i 127.0.0.1 -p 21 -w -d "$root"/shop-one -u shop_one_user -P '<FTP_PASSWORD>' >/tmp/ftp-shop-one.log 2>&1 &
/usr/bin/python3 -m pyftpdlib -i 127.0.0.2 -p 21 -w -d "$root"/shop-two -u shop_two_user -P '<FTP_PASSWORD_2>' >/tmp/ftp-shop-two.log 2>&1 &
for address in 127.0.0.1 127.0.0.2; do
  for try in $(seq 50); do (echo > /dev/tcp/$address/21) 2>/dev/null && break; sleep 0.2; done
done
