#!/usr/bin/env bash
# Installs (Debian packages) and starts what TalraLix's jobs need on this machine, builds, then
#   ./run.sh test                        builds and runs the tests
#   ./run.sh CLASS [Name=Value ...] METHOD [argument ...]
#                                        runs the example program (see README.md)
# Services: Xvfb :99, CUPS with the cups-pdf printers CheckPrinter and CopyPrinter, the check
# service stand-in on localhost:8708, Dovecot POP3 on localhost:8110, the SMTP sink on
# localhost:8025. Their files and logs are under /tmp/talralix.
set -e
cd "$(dirname "$0")"
R=/tmp/talralix
export DISPLAY=:99 MONO_IOMAP=all
mkdir -p $R

wait_for() { for _ in $(seq 100); do eval "$1" >/dev/null 2>&1 && return 0; sleep 0.2; done; echo "run.sh: $2 did not start" >&2; exit 1; }
port_open() { (exec 3<>/dev/tcp/127.0.0.1/$1) 2>/dev/null; }

packages="mono-complete xvfb cups printer-driver-cups-pdf poppler-utils dovecot-pop3d python3-aiosmtpd"
if ! dpkg -s $packages >/dev/null 2>&1; then
  { apt-get update && DEBIAN_FRONTEND=noninteractive apt-get install -y $packages; } >$R/install.log 2>&1 \
    || { cat $R/install.log >&2; exit 1; }
fi

build() { dotnet build "$1" >$R/build.log 2>&1 || { cat $R/build.log >&2; exit 1; }; }
build stubs/GLyCheckUtils/GLyCheckUtils.vbproj
build example/TalraLixExample.vbproj

pgrep -x Xvfb >/dev/null || { Xvfb :99 -screen 0 1280x1024x24 >$R/xvfb.log 2>&1 & }
wait_for "test -e /tmp/.X11-unix/X99" Xvfb

for queue in check copy; do
  mkdir -p $R/pdf/$queue
  printf 'Out %s\nLabel 2\n' $R/pdf/$queue >/etc/cups/cups-pdf-$queue.conf
done
lpstat -r 2>/dev/null | grep -q 'is running' || cupsd
wait_for "lpstat -r | grep -q 'is running'" cupsd
lpstat -p CheckPrinter >/dev/null 2>&1 || lpadmin -p CheckPrinter -E -v cups-pdf:/check -m drv:///sample.drv/generic.ppd 2>/dev/null
lpstat -p CopyPrinter >/dev/null 2>&1 || lpadmin -p CopyPrinter -E -v cups-pdf:/copy -m drv:///sample.drv/generic.ppd 2>/dev/null

port_open 8708 || { nohup mono stubs/GLyCheckUtils/bin/Debug/net48/GLyCheckUtils.exe >$R/glycheckutils.log 2>&1 & }
wait_for "port_open 8708" "the check service stand-in"

mkdir -p $R/mail/checks/Maildir/{new,cur,tmp}
chown -R mail:mail $R/mail
port_open 8110 || dovecot -c stubs/dovecot/dovecot.conf
wait_for "port_open 8110" dovecot

mkdir -p $R/smtp/{new,cur,tmp}
port_open 8025 || { nohup /usr/bin/python3 -m aiosmtpd -n -l 127.0.0.1:8025 -c aiosmtpd.handlers.Mailbox $R/smtp >$R/smtp.log 2>&1 & }
wait_for "port_open 8025" "the SMTP sink"

if [ "$1" = test ]; then
  dotnet test tests/TalraLix.Tests.vbproj
else
  mono example/bin/Debug/net48/TalraLixExample.exe "$@"
fi
