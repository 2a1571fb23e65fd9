#!/usr/bin/env bash
# Builds the site and starts it at http://127.0.0.1:8080/UI.ActReports.Web/ : PostgreSQL (the SQL Server
# stand-in) loaded anew with stubs/tsql.sql, db/schema.sql and db/sample.sql, and mono-fastcgi-server4
# behind nginx. Installs the Debian packages it needs. Run as root; run again to restart.
set -euo pipefail
cd "$(dirname "$0")"
top=$PWD
run=$top/.run
mkdir -p "$run"

need=()
for p in mono-fastcgi-server4 nginx postgresql; do dpkg -s "$p" >/dev/null 2>&1 || need+=("$p"); done
if [ ${#need[@]} -gt 0 ]; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq "${need[@]}" >/dev/null
fi

dotnet build src/UIActReportsWeb.vbproj -nologo -v q
[ -f "$run/mono.pid" ] && kill "$(cat "$run/mono.pid")" 2>/dev/null || true
[ -f "$run/nginx.pid" ] && kill "$(cat "$run/nginx.pid")" 2>/dev/null || true
sleep 1

# Database: the local PostgreSQL cluster, database actreports made anew.
ver=$(ls /usr/lib/postgresql | sort -n | tail -1)
pg_lsclusters -h | grep -q "^$ver main" || pg_createcluster "$ver" main >/dev/null
pg_ctlcluster "$ver" main start >/dev/null 2>&1 || true
until pg_isready -q -h 127.0.0.1; do sleep 1; done
su postgres -c "psql -q -v ON_ERROR_STOP=1" >/dev/null <<'SQL'
Drop Database If Exists actreports;
Do $$ Begin If Not Exists (Select * From pg_roles Where rolname = 'actreports') Then Create Role actreports Login Password 'actreports'; End If; End $$;
Create Database actreports Owner actreports Encoding 'UTF8' Template template0;
SQL
PGPASSWORD=actreports psql -q -h 127.0.0.1 -U actreports -d actreports -v ON_ERROR_STOP=1 -f stubs/tsql.sql -f db/schema.sql -f db/sample.sql

# Web server: mono-fastcgi-server4 on 127.0.0.1:9000, nginx on 127.0.0.1:8080.
cat > "$run/nginx.conf" <<CONF
pid $run/nginx.pid;
error_log $run/nginx-error.log;
events {}
http {
  access_log $run/nginx-access.log;
  client_body_temp_path $run/body;
  fastcgi_temp_path $run/fastcgi;
  proxy_temp_path $run/proxy;
  uwsgi_temp_path $run/uwsgi;
  scgi_temp_path $run/scgi;
  server {
    listen 127.0.0.1:8080;
    location /UI.ActReports.Web/ {
      include /etc/nginx/fastcgi_params;
      fastcgi_param SCRIPT_FILENAME $top/src\$fastcgi_script_name;
      fastcgi_param PATH_INFO "";
      fastcgi_pass 127.0.0.1:9000;
    }
  }
}
CONF
nohup fastcgi-mono-server4 /applications=/UI.ActReports.Web:"$top/src/" /socket=tcp:127.0.0.1:9000 >"$run/mono.log" 2>&1 &
echo $! > "$run/mono.pid"
nginx -c "$run/nginx.conf"
for i in $(seq 60); do
  curl -s -o /dev/null -f http://127.0.0.1:8080/UI.ActReports.Web/SignIn.ashx && break
  sleep 1
done
echo "Site: http://127.0.0.1:8080/UI.ActReports.Web/SignIn.ashx"
