#!/usr/bin/env bash
# Stand-in for the back office: starts Debian's vsftpd on 127.0.0.1 with stubs/ftp/vsftpd.conf,
# with one local user whose folder holds the files the office exchanges with the device
# (what it sends: KKK<emp><agent>.ext, e.g. ART01001.DAT; what it receives: the sales files).
# Idempotent; run as root. Settings (environment): FTP_PORT (2121), FTP_USER (pocketftp),
# FTP_PASSWORD (pocket01), FTP_ROOT (/srv/pocketftp). The program reaches it through its own
# server table (FTP<emp>.CFG): IP 127.0.0.1, port FTP_PORT, user, password, passive "S".
set -euo pipefail
here="$(cd "$(dirname "$0")" && pwd)"
port="${FTP_PORT:-2121}"
user="${FTP_USER:-pocketftp}"
password="${FTP_PASSWORD:-pocket01}"
root="${FTP_ROOT:-/srv/pocketftp}"

# The user: a shell listed in /etc/shells (PAM's pam_shells), home = the served folder.
if ! id "$user" >/dev/null 2>&1; then
  useradd --home-dir "$root" --no-create-home --shell /bin/sh "$user"
fi
echo "$user:$password" | chpasswd
mkdir -p "$root" /var/run/vsftpd/empty
chown "$user:$user" "$root"

# Something answering on that port already: nothing more to do.
escucha() { (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null; }
if escucha; then
  exit 0
fi
/usr/sbin/vsftpd "$here/vsftpd.conf" "-olisten_port=$port" "-olocal_root=$root"
for _ in $(seq 1 50); do
  escucha && exit 0
  sleep 0.1
done
echo "vsftpd did not start on 127.0.0.1:$port" >&2
exit 1
