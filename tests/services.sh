#!/usr/bin/env bash
# Starts what the tests need on this machine (as root): Xvfb on $DISPLAY and a vsftpd on
# 127.0.0.1:21 with its own config, and the FTP test user whose home is the FTP root.
set -eu
: "${DISPLAY:=:99}" "${NOWBOOK_FTP_USER:=nbtest}" "${NOWBOOK_FTP_PASSWORD:=nbtest-pass}"
if ! xdpyinfo -display "$DISPLAY" >/dev/null 2>&1; then
  Xvfb "$DISPLAY" -screen 0 1024x768x24 >/dev/null 2>&1 &
  for i in $(seq 50); do xdpyinfo -display "$DISPLAY" >/dev/null 2>&1 && break; sleep 0.1; done
fi
id "$NOWBOOK_FTP_USER" >/dev/null 2>&1 || useradd -m -s /bin/bash "$NOWBOOK_FTP_USER"
echo "$NOWBOOK_FTP_USER:$NOWBOOK_FTP_PASSWORD" | chpasswd
mkdir -p /tmp/nowbook-vsftpd/empty
cat > /tmp/nowbook-vsftpd/vsftpd.conf <<CONF
listen=YES
listen_address=127.0.0.1
anonymous_enable=NO
local_enable=YES
write_enable=YES
local_umask=022
seccomp_sandbox=NO
pasv_enable=YES
ls_recurse_enable=YES
chroot_local_user=YES
allow_writeable_chroot=YES
secure_chroot_dir=/tmp/nowbook-vsftpd/empty
pam_service_name=vsftpd
CONF
if ! pgrep -f "vsftpd /tmp/nowbook-vsftpd/vsftpd.conf" >/dev/null; then
  pkill -x vsftpd || true   # a vsftpd started from Debian's own config would hold port 21 read-only
  sleep 0.5
  vsftpd /tmp/nowbook-vsftpd/vsftpd.conf >/dev/null 2>&1 &
  for i in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/21) 2>/dev/null && break; sleep 0.1; done
fi
