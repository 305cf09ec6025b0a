#!/bin/bash
# SFTP server for the 002 (RENROVANCheckearConcentrador) tests, run as root, safe to run again:
# Debian's openssh-server on 127.0.0.1:22, user "renrovan" with password "renrovan", and the empty
# folder /srv/renrovan/bin readable by that user. The tests put their .bin files in that folder.
set -e
[ -x /usr/sbin/sshd ] || { apt-get update; apt-get install -y openssh-server; }
id renrovan >/dev/null 2>&1 || useradd -m -s /bin/sh renrovan
echo 'renrovan:renrovan' | chpasswd
mkdir -p /srv/renrovan/bin
chmod 755 /srv/renrovan /srv/renrovan/bin
mkdir -p /run/sshd
ssh-keygen -A
printf 'ListenAddress 127.0.0.1\nPasswordAuthentication yes\n' > /etc/ssh/sshd_config.d/renrovan.conf
(exec 3<>/dev/tcp/127.0.0.1/22) 2>/dev/null || /usr/sbin/sshd
