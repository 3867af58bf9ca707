#!/usr/bin/env bash
# Starts the stand-ins on 127.0.0.1 in the background, with the ports of stubs/OnlineSzamla.config:
# the tax authority's service (NavService), the SMTP server (Debian's aiosmtpd, mails kept in
# stubs/mail as a Maildir) and SQL Server (tds/tds_stub.py). Waits until all three listen.
# "stubs/start.sh stop" stops them.
here=$(cd "$(dirname "$0")" && pwd)
config=$here/OnlineSzamla.config
if [ "$1" = stop ]; then
  [ -f "$here/.pids" ] && kill $(cat "$here/.pids") 2>/dev/null
  rm -f "$here/.pids"
  exit 0
fi
setting() { sed -n "s:.*<$1>\(.*\)</$1>.*:\1:p" "$config"; }
nav_port=$(setting BaseAddress | sed 's#.*:\([0-9]*\)/.*#\1#')
smtp_port=$(setting SmtpPort)
sql_port=$(setting ConnectionString | sed 's#.*Data Source=[^,]*,\([0-9]*\).*#\1#')
dotnet build -v q -nologo "$here/NavService" >/dev/null || exit 1
dotnet "$here/NavService/bin/Debug/net10.0/NavService.dll" "$config" >"$here/nav.log" 2>&1 &
echo $! >"$here/.pids"
mkdir -p "$here/mail/tmp" "$here/mail/new" "$here/mail/cur"
/usr/bin/python3 -m aiosmtpd -n -l "127.0.0.1:$smtp_port" -c aiosmtpd.handlers.Mailbox "$here/mail" >"$here/smtp.log" 2>&1 &
echo $! >>"$here/.pids"
python3 "$here/tds/tds_stub.py" "$config" >"$here/tds.log" 2>&1 &
echo $! >>"$here/.pids"
for port in $nav_port $smtp_port $sql_port; do
  for i in $(seq 100); do
    (exec 3<>/dev/tcp/127.0.0.1/$port) 2>/dev/null && break
    sleep 0.2
  done
  (exec 3<>/dev/tcp/127.0.0.1/$port) 2>/dev/null || { echo "stand-in on port $port did not start"; exit 1; }
done
echo "stand-ins listening: service $nav_port, SMTP $smtp_port, SQL Server $sql_port"
