#!/usr/bin/env bash
# Stops the nginx and fastcgi-mono-server4 that start.sh started (same CAMS_RUN).
ROOT=$(cd "$(dirname "$0")/.." && pwd)
RUN=${CAMS_RUN:-$ROOT/.run}
[ -f "$RUN/nginx.pid" ] && nginx -c "$RUN/nginx.conf" -s stop 2>/dev/null
[ -f "$RUN/fastcgi.pid" ] && kill "$(cat "$RUN/fastcgi.pid")" 2>/dev/null
rm -f "$RUN/fastcgi.pid"
exit 0
