#!/usr/bin/env bash
# Builds galnetix and serves src/ with fastcgi-mono-server4 behind nginx on 127.0.0.1:${PORT:-8080}.
# Runs in the foreground; Ctrl-C stops both. Needs Debian's mono-devel, mono-fastcgi-server4, nginx-light.
set -euo pipefail
root=$(cd "$(dirname "$0")" && pwd)
port=${PORT:-8080}
fport=${FASTCGI_PORT:-$((port + 1000))}
store=${GALNETIX_EXCHANGE_STORE:-$root/src/App_Data/ExchangeStore}
[ "${NO_BUILD:-}" = 1 ] || dotnet build "$root/galnetix.sln" -nologo -v:q

. "$root/host-env.sh"
export GALNETIX_EXCHANGE_STORE=$store
# The cloud portal stand-in (stubs/CloudPortal) is served below as a second application under /portal/.
export GALNETIX_PORTAL_URL=${GALNETIX_PORTAL_URL:-http://127.0.0.1:$port/portal/}

# A new store starts from the sample directory of the Exchange stand-in.
if [ ! -d "$store" ] && [ -d "$root/stubs/Independentsoft.Exchange/SampleStore" ]; then
  mkdir -p "$store" && cp -r "$root/stubs/Independentsoft.Exchange/SampleStore/." "$store/"
fi

conf=$(mktemp -d) && chmod 755 "$conf"
cat > "$conf/nginx.conf" <<NGINX
daemon off;
worker_processes 1;
pid $conf/nginx.pid;
error_log $conf/error.log;
events { worker_connections 256; }
http {
  access_log off;
  client_body_buffer_size 4m;
  client_max_body_size 32m;
  client_body_temp_path $conf/body;
  fastcgi_temp_path $conf/fastcgi;
  proxy_temp_path $conf/proxy;
  uwsgi_temp_path $conf/uwsgi;
  scgi_temp_path $conf/scgi;
  server {
    listen 127.0.0.1:$port;
    root $root/src;
    location / {
      index default.aspx;
      fastcgi_index default.aspx;
      fastcgi_pass 127.0.0.1:$fport;
      include /etc/nginx/fastcgi_params;
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_param PATH_INFO "";
    }
    location /portal/ {
      alias $root/stubs/CloudPortal/;
      fastcgi_pass 127.0.0.1:$fport;
      include /etc/nginx/fastcgi_params;
      fastcgi_param SCRIPT_FILENAME \$request_filename;
      fastcgi_param PATH_INFO "";
    }
  }
}
NGINX

cd "$root/src"
fastcgi-mono-server4 "/applications=/:$root/src/,/portal/:$root/stubs/CloudPortal/" "/socket=tcp:127.0.0.1:$fport" /printlog=false &
mono_pid=$!
nginx -c "$conf/nginx.conf" &
nginx_pid=$!
# Mail (web.config: SMTP on 127.0.0.1:2525) is written as files into /tmp/galnetix-mail.
mono "$root/stubs/SmtpPickup/bin/SmtpPickup.exe" 2525 /tmp/galnetix-mail &
smtp_pid=$!
trap 'kill $nginx_pid $mono_pid $smtp_pid 2>/dev/null; wait 2>/dev/null; rm -rf "$conf"' EXIT INT TERM
echo "galnetix: http://127.0.0.1:$port/logon.aspx"
wait -n $mono_pid $nginx_pid
