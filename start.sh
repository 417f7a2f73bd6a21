#!/usr/bin/env bash
# Starts the site: builds it (unless NO_BUILD is set), builds its database from App_Data/app.sql when missing, and
# starts the reporting API stand-in, fastcgi-mono-server4 and nginx in the background.
# Settings: PORT (8080), FCGI_PORT (9000), API_PORT (9100), ROOT (the web root, src). Pids and logs go to ROOT/../run.
set -e
cd "$(dirname "$0")"
PORT=${PORT:-8080} FCGI_PORT=${FCGI_PORT:-9000} API_PORT=${API_PORT:-9100}
ROOT=$(realpath "${ROOT:-src}")
RUN=$(realpath -m "$ROOT/../run")
[ -n "$NO_BUILD" ] || { dotnet build src/App.vbproj; dotnet build stubs/ReportingApi/ReportingApi.vbproj; }
mkdir -p "$RUN"
DB="$ROOT/App_Data/app.db"
if [ ! -f "$DB" ]; then
  sqlite3 "$DB" < "$ROOT/App_Data/app.sql"
  sqlite3 "$DB" "UPDATE SystemSettings SET BaseURL = 'http://127.0.0.1:$API_PORT'"
fi
KEY=$(sqlite3 "$DB" "SELECT ReportingAPIKey FROM SystemSettings")
nohup mono stubs/ReportingApi/bin/Debug/net48/ReportingApi.exe "$API_PORT" "$KEY" stubs/ReportingApi/reports.json >"$RUN/api.log" 2>&1 &
echo $! >"$RUN/api.pid"
nohup fastcgi-mono-server4 /applications=/:"$ROOT" /socket=tcp:127.0.0.1:"$FCGI_PORT" >"$RUN/fastcgi.log" 2>&1 &
echo $! >"$RUN/fastcgi.pid"
cat >"$RUN/nginx.conf" <<CONF
pid $RUN/nginx.pid;
error_log $RUN/nginx-error.log;
events {}
http {
  access_log off;
  server {
    listen 127.0.0.1:$PORT;
    root $ROOT;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_param PATH_INFO "";
      fastcgi_pass 127.0.0.1:$FCGI_PORT;
    }
  }
}
CONF
nginx -p "$RUN" -c "$RUN/nginx.conf"
echo "The site answers on http://localhost:$PORT/ (stop it with: kill \$(cat $RUN/*.pid))"
