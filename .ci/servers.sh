#!/usr/bin/env bash
# Starts the local servers that the jobs and tests talk to (run as root): see README.md.
# FTP: Debian's vsftpd on 127.0.0.1:21, plain FTP and explicit FTPS (AUTH TLS), user welrolor / welrolor,
# chroot /srv/welrolor-ftp with /users/welrolor/. HTTP: python3 http.server on 127.0.0.1:80 serving /srv/welrolor-www.
# The fixed host names the code uses point at this machine through /etc/hosts (faq.example at 127.0.0.2, where the
# error service stand-in listens). Safe to run again.
set -euo pipefail
FTPUSER=welrolor FTPPASS=welrolor FTPROOT=/srv/welrolor-ftp WWW=/srv/welrolor-www CERTDIR=/etc/ssl/welrolor
HOSTS="backup3.datentresor.example download.example download2.installer.example"

for h in $HOSTS; do
    grep -Eq "^127\.0\.0\.1[[:space:]]+(.*[[:space:]])?$h([[:space:]]|\$)" /etc/hosts || echo "127.0.0.1 $h" >>/etc/hosts
done

# faq.example: brabeDex's error service stand-in (stubs/ErrorService) listens there on port 80, so it lies on
# 127.0.0.2, apart from the web server on 127.0.0.1
grep -v "[[:space:]]faq\.example\$" /etc/hosts >/tmp/hosts.welrolor || true
echo "127.0.0.2 faq.example" >>/tmp/hosts.welrolor && cat /tmp/hosts.welrolor >/etc/hosts && rm /tmp/hosts.welrolor

# TLS certificate naming localhost and the Tresor host, trusted by Mono for this user
mkdir -p "$CERTDIR"
if [ ! -s "$CERTDIR/cert.pem" ]; then
    openssl req -x509 -newkey rsa:2048 -nodes -days 3650 -subj "/CN=localhost" \
        -addext "subjectAltName=DNS:localhost,DNS:backup3.datentresor.example" \
        -keyout "$CERTDIR/key.pem" -out "$CERTDIR/cert.pem" 2>/dev/null
    chmod 600 "$CERTDIR/key.pem"
fi
cert-sync --user "$CERTDIR/cert.pem" >/dev/null

# FTP user with password and its folders
id "$FTPUSER" >/dev/null 2>&1 || useradd -d "$FTPROOT" -s /bin/bash "$FTPUSER"
echo "$FTPUSER:$FTPPASS" | chpasswd
mkdir -p "$FTPROOT/users/$FTPUSER"
chown -R "$FTPUSER:" "$FTPROOT"

conf="$(mktemp)"
cat >"$conf" <<EOF
listen=YES
listen_address=127.0.0.1
listen_port=21
anonymous_enable=NO
local_enable=YES
write_enable=YES
local_umask=022
chroot_local_user=YES
allow_writeable_chroot=YES
pasv_enable=YES
pasv_min_port=40000
pasv_max_port=40100
pasv_address=127.0.0.1
seccomp_sandbox=NO
isolate=NO
isolate_network=NO
pam_service_name=vsftpd
secure_chroot_dir=/var/run/vsftpd/empty
ssl_enable=YES
rsa_cert_file=$CERTDIR/cert.pem
rsa_private_key_file=$CERTDIR/key.pem
force_local_logins_ssl=NO
force_local_data_ssl=NO
require_ssl_reuse=NO
xferlog_enable=YES
EOF
# Debian's own config file and init script; a changed config (or the package's default) means a restart
if ! cmp -s "$conf" /etc/vsftpd.conf; then
    cp "$conf" /etc/vsftpd.conf
    /etc/init.d/vsftpd stop >/dev/null 2>&1 || true
fi
rm -f "$conf"
/etc/init.d/vsftpd start >/dev/null

# 006 installer: the web installation of the sample install medium (CD 24): a newer DVDinfo.xml and the medium's setups
REPO="$(cd "$(dirname "$0")/.." && pwd)"
mkdir -p "$WWW/webinstallation/24"
cp "$REPO/stubs/webinstallation/24/DVDinfo.xml" "$WWW/webinstallation/24/"
ln -sfn "$REPO/stubs/InstallMedium/install" "$WWW/webinstallation/24/install"

listening() { (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null; }

mkdir -p "$WWW"
listening 80 || { setsid python3 -m http.server 80 --bind 127.0.0.1 --directory "$WWW" </dev/null >/var/log/welrolor-http.log 2>&1 & }

for p in 21 80; do
    for i in $(seq 50); do listening $p && break; sleep 0.2; done
    listening $p || { echo "servers.sh: nothing listens on 127.0.0.1:$p" >&2; exit 1; }
done
