#!/bin/sh
# Starts the FTP server for runs and tests (as root): vsftpd on 127.0.0.1 port 21, with the local
# user seldatia, password seldatia, whose home folder is the server's root folder.
set -e
id seldatia >/dev/null 2>&1 || useradd -m seldatia
echo seldatia:seldatia | chpasswd
mkdir -p /var/run/vsftpd/empty
service vsftpd stop >/dev/null 2>&1 || true
vsftpd "$(cd "$(dirname "$0")" && pwd)/vsftpd.conf" >/dev/null 2>&1 &
sleep 1
