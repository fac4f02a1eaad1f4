#!/usr/bin/env bash
# Runs setup.sh, then serves src/ with fastcgi-mono-server4 behind nginx on 127.0.0.1:8080 and
# prints the page's address. `scripts/start.sh stop` stops both.
set -euo pipefail
cd "$(dirname "$0")/.."
root=$PWD/src

stop() {
    if [ -f /tmp/fennoren-nginx.pid ]; then nginx -p "$root/" -c "$PWD/scripts/nginx.conf" -s stop; fi
    if [ -f /tmp/fennoren-fastcgi.pid ]; then kill "$(cat /tmp/fennoren-fastcgi.pid)" 2>/dev/null || true; rm /tmp/fennoren-fastcgi.pid; fi
}
if [ "${1:-}" = stop ]; then stop; exit 0; fi

scripts/setup.sh
stop
nohup fastcgi-mono-server4 /applications=/:"$root" /socket=tcp:127.0.0.1:9000 >/tmp/fennoren-fastcgi.log 2>&1 &
echo $! >/tmp/fennoren-fastcgi.pid
nginx -p "$root/" -c "$PWD/scripts/nginx.conf"
echo "Serving http://127.0.0.1:8080/ShowDraveTro.aspx"
