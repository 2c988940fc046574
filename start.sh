#!/usr/bin/env bash
# Serves the site on 127.0.0.1: nginx on the port (first argument, else $PORT, else 8080) in front
# of Mono's FastCGI ASP.NET server on a Unix socket. The site is src/, or the folder in $SITE.
# Ctrl-C, or ending this command, stops both servers.
set -eu
port=${1:-${PORT:-8080}}
site=$(cd "${SITE:-$(dirname "$0")/src}" && pwd)
[ -f "$site/bin/App.dll" ] || dotnet build "$site/App.vbproj"
run=$(mktemp -d)
trap 'kill $(jobs -p) 2>/dev/null; wait; rm -rf "$run"' EXIT
trap 'exit 0' INT TERM
cat > "$run/nginx.conf" <<CONF
daemon off;
user $(id -un);
pid $run/nginx.pid;
error_log $run/error.log;
events {}
http {
    access_log off;
    server {
        listen 127.0.0.1:$port;
        location / {
            root $site;
            fastcgi_pass unix:$run/mono.sock;
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
        }
    }
}
CONF
fastcgi-mono-server4 /applications=/:"$site" /socket=unix:"$run/mono.sock" &
nginx -c "$run/nginx.conf" &
wait -n
