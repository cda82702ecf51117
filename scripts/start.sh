#!/usr/bin/env bash
# Builds CAMS, brings PostgreSQL up, creates and loads the database if missing, and serves the site
# through fastcgi-mono-server4 behind nginx at http://127.0.0.1:$CAMS_PORT/CAMS/.
# CAMS_SITE (folder served, default src/; its web.config names the database) and CAMS_PORT (8080) may be set by the caller.
set -euo pipefail
ROOT=$(cd "$(dirname "$0")/.." && pwd)
SITE=${CAMS_SITE:-$ROOT/src}
PORT=${CAMS_PORT:-8080}
DB=$(sed -n 's/.*Database=\([^;]*\);.*/\1/p' "$SITE/web.config")
RUN=${CAMS_RUN:-$ROOT/.run}
mkdir -p "$RUN"

[ -n "${CAMS_NOBUILD:-}" ] || dotnet build "$ROOT/src/CAMS.vbproj" -nologo -v q

# PostgreSQL, the cams role and the database
PGVER=$(ls /etc/postgresql | sort -n | tail -1)
pg_ctlcluster "$PGVER" main start 2>/dev/null || true
until su postgres -c "pg_isready -q"; do sleep 1; done
su postgres -c "psql -qtAc \"select 1 from pg_roles where rolname='cams'\"" | grep -q 1 ||
  su postgres -c "psql -qc \"create role cams login password 'cams'\""
if ! su postgres -c "psql -qtAc \"select 1 from pg_database where datname='$DB'\"" | grep -q 1; then
  su postgres -c "createdb -O cams $DB"
  for f in schema seed; do
    PGPASSWORD=cams psql -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -U cams -d "$DB" -f "$ROOT/db/$f.sql"
  done
fi
PGPASSWORD=cams psql -qtA -h 127.0.0.1 -U cams -d "$DB" -c "select case_status_change()" > /dev/null  # the case status-change process, once

# fastcgi-mono-server4 (stubs/ on its PATH for the VB page compiler) and nginx in front of it
FPORT=$((PORT + 1000))
mkdir -p "$SITE/Uploads" "$(sed -n 's/.*pickupDirectoryLocation="\([^"]*\)".*/\1/p' "$SITE/web.config")"
PATH="$ROOT/stubs:$PATH" MONO_IOMAP=all nohup fastcgi-mono-server4 /applications=/CAMS:"$SITE" \
  /socket=tcp:127.0.0.1:$FPORT > "$RUN/fastcgi.log" 2>&1 &
echo $! > "$RUN/fastcgi.pid"
cat > "$RUN/nginx.conf" <<CONF
pid $RUN/nginx.pid;
error_log $RUN/nginx-error.log;
events {}
http {
  access_log off;
  client_max_body_size 20m;
  client_body_temp_path $RUN;
  fastcgi_temp_path $RUN;
  server {
    listen 127.0.0.1:$PORT;
    charset utf-8;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_pass 127.0.0.1:$FPORT;
    }
  }
}
CONF
nginx -c "$RUN/nginx.conf"

# wait until the login page compiles and answers
for i in $(seq 1 120); do
  curl -sf -o /dev/null "http://127.0.0.1:$PORT/CAMS/frmLogin.aspx" && break
  sleep 2
done
echo "CAMS is up: http://127.0.0.1:$PORT/CAMS/frmLogin.aspx"
