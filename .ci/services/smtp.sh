#!/usr/bin/env bash
# SMTP (aiosmtpd) on 127.0.0.1:2525; each message received is kept in the Maildir ${TMPDIR:-/tmp}/backoffice-smtp.
set -e
dir=${TMPDIR:-/tmp}/backoffice-smtp
if ! (exec 3<>/dev/tcp/127.0.0.1/2525) 2>/dev/null; then
  (setsid /usr/bin/python3 -m aiosmtpd -n -l 127.0.0.1:2525 -c aiosmtpd.handlers.Mailbox "$dir" >"$dir.log" 2>&1 &)
  for _ in $(seq 40); do (exec 3<>/dev/tcp/127.0.0.1/2525) 2>/dev/null && break; sleep 0.25; done
fi
echo "smtp: ready on 127.0.0.1:2525"
