#!/usr/bin/env bash
# Starts CALRIZO: the center database (scripts/db.sh), then Mono's FastCGI ASP.NET host for the
# application /CALRIZO and nginx in front of it on loopback, port CENTER_PORT (80 by default), so
# that http://localhost/CALRIZO/Service.asmx reaches the service. "scripts/center.sh stop" stops
# both servers (the database keeps running).
set -euo pipefail
root=$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)
run=$root/.run
port=${CENTER_PORT:-80}
stop() {
  [ -f "$run/nginx.pid" ] && kill "$(cat "$run/nginx.pid")" 2>/dev/null || true
  [ -f "$run/fastcgi.pid" ] && kill "$(cat "$run/fastcgi.pid")" 2>/dev/null || true
  rm -f "$run/nginx.pid" "$run/fastcgi.pid"; sleep 1
}
stop
[ "${1:-}" = stop ] && exit 0
source "$root/scripts/db.sh"
dotnet build "$root/001_CALRIZO/src/CALRIZO.vbproj" -nologo -v q -clp:NoSummary
app=$root/001_CALRIZO/src
mkdir -p "$run"
fastcgi-mono-server4 /applications=/CALRIZO:"$app"/ /socket=tcp:127.0.0.1:9081 > "$run/fastcgi.log" 2>&1 &
echo $! > "$run/fastcgi.pid"
cat > "$run/nginx.conf" <<CONF
pid $run/nginx.pid;
error_log $run/nginx-error.log;
events {}
http {
  access_log off;
  server {
    listen $port;
    server_name localhost;
    location / {
      root $app;
      fastcgi_pass 127.0.0.1:9081;
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
    }
  }
}
CONF
nginx -c "$run/nginx.conf" -p "$run"
# The first request compiles the application; wait until the service page answers.
for i in $(seq 60); do
  curl -sf -o /dev/null "http://localhost:$port/CALRIZO/Service.asmx?wsdl" && exit 0
  sleep 1
done
echo "CALRIZO did not answer on port $port; see $run/fastcgi.log" >&2
exit 1
