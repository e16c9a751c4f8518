#!/usr/bin/env bash
# Starts the mail tests' servers on loopback, from Debian's packages (.ci/run installs them):
#   POP3  dovecot  127.0.0.1:110   user office / password office, maildir DIR/pop/Maildir
#   SMTP  aiosmtpd 127.0.0.1:2525  every message received goes into the maildir DIR/smtp
#   FTP   vsftpd   127.0.0.1:2121  anonymous, uploads into DIR/ftp/incoming
# Usage: servers.sh DIR. Prints the servers' PIDs once all three listen.
set -euo pipefail
dir=$1
mkdir -p "$dir"/{pop/Maildir/{new,cur,tmp},run,smtp/{new,cur,tmp},ftp/incoming,empty}
chmod 755 "$dir" "$dir/ftp"
chmod -R 777 "$dir/pop"
chown ftp "$dir/ftp/incoming"

cat > "$dir/dovecot.conf" <<CONF
protocols = pop3
listen = 127.0.0.1
base_dir = $dir/run
log_path = $dir/dovecot.log
ssl = no
disable_plaintext_auth = no
passdb {
  driver = passwd-file
  args = scheme=PLAIN username_format=%u $dir/pop/users
}
userdb {
  driver = static
  args = uid=nobody gid=nogroup home=$dir/pop
}
mail_location = maildir:$dir/pop/Maildir
CONF
echo "office:{PLAIN}office" > "$dir/pop/users"

cat > "$dir/vsftpd.conf" <<CONF
listen=YES
listen_address=127.0.0.1
listen_port=2121
background=NO
anonymous_enable=YES
local_enable=NO
write_enable=YES
anon_upload_enable=YES
anon_umask=022
anon_root=$dir/ftp
secure_chroot_dir=$dir/empty
pasv_min_port=30000
pasv_max_port=30100
pasv_address=127.0.0.1
seccomp_sandbox=NO
isolate=NO
isolate_network=NO
vsftpd_log_file=$dir/vsftpd.log
CONF

/usr/sbin/dovecot -F -c "$dir/dovecot.conf" >/dev/null 2>&1 &
pids=$!
/usr/bin/python3 -m aiosmtpd -n -l 127.0.0.1:2525 -c aiosmtpd.handlers.Mailbox "$dir/smtp" >/dev/null 2>&1 &
pids="$pids $!"
/usr/sbin/vsftpd "$dir/vsftpd.conf" >/dev/null 2>&1 &
pids="$pids $!"

for port in 110 2525 2121; do
  for _ in $(seq 50); do
    (exec 3<>/dev/tcp/127.0.0.1/$port) 2>/dev/null && continue 2
    sleep 0.1
  done
  echo "nothing listens on 127.0.0.1:$port" >&2
  kill $pids
  exit 1
done
echo $pids
