#!/bin/bash
# Installs what is missing, starts PostgreSQL, builds App.dll, assembles the site in .run/site and
# serves it with fastcgi-mono-server4 behind nginx on 127.0.0.1:8080. Run as root.
set -euo pipefail
cd "$(dirname "$0")/.."
ROOT=$PWD RUN=$PWD/.run SITE=$PWD/.run/site
"$ROOT/scripts/stop.sh" --site-only
mkdir -p "$RUN/tmp"

if ! command -v fastcgi-mono-server4 >/dev/null || ! command -v nginx >/dev/null || ! command -v pg_ctlcluster >/dev/null \
   || [ ! -e /usr/lib/mono/4.5/System.Web.Extensions.dll ]; then
  apt-get update -q
  DEBIAN_FRONTEND=noninteractive apt-get install -y -q mono-fastcgi-server4 nginx-light libmono-system-web-extensions4.0-cil postgresql
fi

# PostgreSQL: the cluster, the emr role and database, the schema.
read -r ver cluster status <<<"$(pg_lsclusters -h | awk 'NR==1 {print $1, $2, $4}')"
if [ "$status" != online ]; then pg_ctlcluster "$ver" "$cluster" start; touch "$RUN/pg-started"; fi
sql() { su postgres -c "psql -tAc \"$1\""; }
[ "$(sql "SELECT 1 FROM pg_roles WHERE rolname = 'emr'")" = 1 ] || sql "CREATE ROLE emr LOGIN PASSWORD 'emr'"
[ "$(sql "SELECT 1 FROM pg_database WHERE datname = 'emr'")" = 1 ] || sql "CREATE DATABASE emr OWNER emr"
PGPASSWORD=emr psql -q -h 127.0.0.1 -U emr -d emr -v ON_ERROR_STOP=1 -f src/schema.sql

# Build and lay out the site as the page addresses itself.
dotnet build src/App.vbproj -nologo -v q -clp:ErrorsOnly -c Release -o "$RUN/build"
rm -rf "$SITE" && mkdir -p "$SITE/EMR" "$SITE/bin"
cp src/TreatmentBoard.aspx "$SITE/EMR/" && cp src/web.config stubs/Login.aspx "$SITE/" && cp "$RUN"/build/*.dll "$SITE/bin/"

# fastcgi-mono-server4 finds the vbnc stand-in first on its PATH.
PATH="$ROOT/stubs:$PATH" nohup fastcgi-mono-server4 /applications=/:"$SITE/" /socket=tcp:127.0.0.1:9000 \
  >"$RUN/fastcgi.log" 2>&1 &
echo $! >"$RUN/fastcgi.pid"
cat >"$RUN/nginx.conf" <<CONF
user root;
pid $RUN/nginx.pid;
error_log $RUN/nginx-error.log;
events {}
http {
  access_log off;
  client_body_temp_path $RUN/tmp/body; fastcgi_temp_path $RUN/tmp/fastcgi; proxy_temp_path $RUN/tmp/proxy;
  uwsgi_temp_path $RUN/tmp/uwsgi; scgi_temp_path $RUN/tmp/scgi;
  server {
    listen 127.0.0.1:8080;
    root $SITE;
    location / {
      fastcgi_pass 127.0.0.1:9000;
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
    }
  }
}
CONF
nginx -c "$RUN/nginx.conf" -p "$RUN"

# The first request compiles the markup; wait until the sign-in page answers.
for _ in $(seq 1 120); do
  curl -sf -o /dev/null http://127.0.0.1:8080/Login.aspx && break
  sleep 1
done
curl -sf -o /dev/null http://127.0.0.1:8080/Login.aspx
echo "Treatment board: http://127.0.0.1:8080/EMR/TreatmentBoard.aspx?pt_no=<patient>"
