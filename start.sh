#!/bin/bash
# Starts one part, e.g. ./start.sh 003_VBUploadCenter 8083: nginx on 127.0.0.1:PORT hands every
# request to fastcgi-mono-server4, which runs the site in PART/src. Runs until stopped.
set -e
usage="usage: ./start.sh 001_UploadCenter|002_CSUploadCenter|003_VBUploadCenter PORT"
part=${1%/}; port=${2:?$usage}
cd "$(dirname "$0")"
site=$PWD/$part/src
[ -f "$site/web.config" ] || { echo "$usage" >&2; exit 2; }
run=$(mktemp -d)
trap 'kill $(jobs -p) 2>/dev/null; rm -rf "$run"' EXIT
trap 'exit 0' INT TERM
cat > "$run/nginx.conf" <<CONF
daemon off; pid $run/nginx.pid; error_log $run/error.log;
events {}
http {
  access_log off; client_max_body_size 64m;
  client_body_temp_path $run/body; fastcgi_temp_path $run/fastcgi;
  server {
    listen 127.0.0.1:$port; root $site;
    location / {
      fastcgi_pass 127.0.0.1:$((port + 10000)); include /etc/nginx/fastcgi_params;
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name; fastcgi_param PATH_INFO "";
    }
  }
}
CONF
if [ "$part" = 001_UploadCenter ]; then
  # 001's database: the SQL Server stand-in, at the port that web.config's connection string names.
  mkdir -p "$site/App_Data"
  dotnet stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll "$(grep -o '127.0.0.1,[0-9]*' "$site/web.config" | cut -d, -f2)" "$site/App_Data/Database.txt" &
fi
MONO_TRACE_LISTENER=Console.Error fastcgi-mono-server4 /applications=/:"$site" /socket=tcp:127.0.0.1:$((port + 10000)) > "$run/mono.log" &
nginx -c "$run/nginx.conf" &
echo "$part listens on http://127.0.0.1:$port/"
wait -n
