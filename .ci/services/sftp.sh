#!/usr/bin/env bash
# SFTP: sshd on 127.0.0.1:2222 with its own config and host key; user backoffice, password backoffice,
# shut in /srv/backoffice-sftp/root, where it writes to the folder entrada.
set -e
dir=/srv/backoffice-sftp
if ! (exec 3<>/dev/tcp/127.0.0.1/2222) 2>/dev/null; then
  id backoffice >/dev/null 2>&1 || useradd -M -d / -s /usr/sbin/nologin backoffice
  echo backoffice:backoffice | chpasswd
  mkdir -p $dir/root/entrada /run/sshd
  chown root:root $dir $dir/root && chmod 755 $dir $dir/root
  chown backoffice $dir/root/entrada
  [ -f $dir/host_key ] || ssh-keygen -q -t ed25519 -N '' -f $dir/host_key
  cat > $dir/sshd_config <<CONF
Port 2222
ListenAddress 127.0.0.1
HostKey $dir/host_key
PidFile $dir/sshd.pid
UsePAM no
PasswordAuthentication yes
KbdInteractiveAuthentication no
AuthorizedKeysFile none
AllowUsers backoffice
ChrootDirectory $dir/root
ForceCommand internal-sftp
Subsystem sftp internal-sftp
CONF
  /usr/sbin/sshd -f $dir/sshd_config -E $dir/sshd.log
  for _ in $(seq 40); do (exec 3<>/dev/tcp/127.0.0.1/2222) 2>/dev/null && break; sleep 0.25; done
fi
echo "sftp: ready on 127.0.0.1:2222"
