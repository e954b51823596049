#!/usr/bin/env bash
# Starts the site on 127.0.0.1: PostgreSQL with the schema and the sample data (loaded anew),
# the build, fastcgi-mono-server4 and nginx in front of it. "bash start.sh stop" ends what it started.
set -euo pipefail
root=$(cd "$(dirname "$0")" && pwd)
site=$root/src
run=$root/.run
port=${PORT:-8080}
export PGPASSWORD=radiology

stop() {
  for name in nginx fastcgi postgres; do
    [ -f "$run/$name.pid" ] || continue
    pid=$(cat "$run/$name.pid")
    kill "$pid" 2>/dev/null || true
    while kill -0 "$pid" 2>/dev/null; do sleep 0.2; done
    rm -f "$run/$name.pid"
  done
}
stop
[ "${1:-}" = stop ] && exit 0
mkdir -p "$run/tmp" "$run/path"

if ! pg_lsclusters -h | grep -q online; then
  pg_ctlcluster 15 main start
  head -1 /var/lib/postgresql/15/main/postmaster.pid > "$run/postgres.pid"
fi
su postgres -c "psql -q -v ON_ERROR_STOP=1" <<'SQL'
DO $$ BEGIN CREATE ROLE radiology LOGIN PASSWORD 'radiology'; EXCEPTION WHEN duplicate_object THEN NULL; END $$;
DROP DATABASE IF EXISTS radiology WITH (FORCE);
CREATE DATABASE radiology OWNER radiology;
SQL
psql -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -U radiology -d radiology -f "$site/App_Data/schema.sql" -f "$site/stubs/sample-data.sql"

dotnet build "$site/App.vbproj" -nologo -v q

# ASP.NET compiles the VB markup with a program named vbnc: Roslyn's vbc under mono
printf '#!/bin/sh\nexec mono "%s/bin/roslyn/vbc.exe" -nologo "$@"\n' "$site" > "$run/path/vbnc"
chmod +x "$run/path/vbnc"
TMPDIR=$run/tmp PATH=$run/path:$PATH MONO_IOMAP=all \
  fastcgi-mono-server4 /applications=/:"$site" /socket=tcp:127.0.0.1:9000 > "$run/fastcgi.log" 2>&1 &
echo $! > "$run/fastcgi.pid"

cat > "$run/nginx.conf" <<CONF
daemon off;
pid $run/nginx-master.pid;
error_log $run/nginx-error.log;
events {}
http {
  access_log off;
  client_body_temp_path $run/tmp;
  server {
    listen 127.0.0.1:$port;
    root $site;
    location / {
      fastcgi_pass 127.0.0.1:9000;
      include /etc/nginx/fastcgi_params;
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_param PATH_INFO "";
    }
  }
}
CONF
nginx -p "$run" -c "$run/nginx.conf" &
echo $! > "$run/nginx.pid"

for _ in $(seq 120); do
  curl -sf -o /dev/null "http://127.0.0.1:$port/stubs/Login.aspx" && break
  sleep 1
done
curl -sf -o /dev/null "http://127.0.0.1:$port/stubs/Login.aspx"
echo "Open http://127.0.0.1:$port/Radiology/RadiologyResultStatus.aspx?DoCode=1"
