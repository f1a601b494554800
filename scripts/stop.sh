#!/bin/bash
# Stops what scripts/start.sh started: nginx and fastcgi-mono-server4, and PostgreSQL when start.sh
# started it (not with --site-only).
cd "$(dirname "$0")/../.run" 2>/dev/null || exit 0
[ -f nginx.pid ] && nginx -c "$PWD/nginx.conf" -p "$PWD" -s quit 2>/dev/null
[ -f fastcgi.pid ] && kill "$(cat fastcgi.pid)" 2>/dev/null
rm -f fastcgi.pid
if [ "${1:-}" != --site-only ] && [ -f pg-started ]; then
  read -r ver cluster <<<"$(pg_lsclusters -h | awk 'NR==1 {print $1, $2}')"
  pg_ctlcluster "$ver" "$cluster" stop && rm -f pg-started
fi
exit 0
