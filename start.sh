#!/usr/bin/env bash
# Serves the site at http://127.0.0.1:${PORT:-8080}/ in the foreground until stopped: Mono's FastCGI
# server runs the repository root as application "/" behind nginx. Installs what is missing,
# builds bin/App.dll, and creates App_Data/app.db from src/schema.sql (and $SEED when set) when
# it is missing.
set -e
cd "$(dirname "$0")"
PORT=${PORT:-8080}
pkgs="mono-devel mono-fastcgi-server4 nginx-light libmono-system-web-extensions4.0-cil libmono-sqlite4.0-cil sqlite3"
dpkg -s $pkgs >/dev/null 2>&1 || { apt-get update -q && DEBIAN_FRONTEND=noninteractive apt-get install -y -q $pkgs; }
[ -d node_modules/jquery ] || npm install --no-audit --no-fund
dotnet build src/App.vbproj -nologo -v q
mkdir -p App_Data obj
[ -f App_Data/app.db ] || cat src/schema.sql $SEED | sqlite3 App_Data/app.db
sock=$PWD/obj/fastcgi-$PORT.sock
rm -f "$sock"
cat > obj/nginx-$PORT.conf <<CONF
user root;
daemon off;
pid $PWD/obj/nginx-$PORT.pid;
error_log stderr;
events {}
http {
  access_log off;
  server {
    listen 127.0.0.1:$PORT;
    root $PWD;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_param PATH_INFO "";
      fastcgi_pass unix:$sock;
    }
  }
}
CONF
PATH="$PWD/stubs:$PATH" fastcgi-mono-server4 /applications=/:"$PWD" /socket=unix /filename="$sock" & fcgi=$!
nginx -c "$PWD/obj/nginx-$PORT.conf" & web=$!
trap 'kill $fcgi $web 2>/dev/null' EXIT
trap exit INT TERM
wait
