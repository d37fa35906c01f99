#!/usr/bin/env bash
# ./site.sh start  builds the site and serves it at http://127.0.0.1:$PORT/ (default 8080) until Ctrl+C.
# ./site.sh test   builds it, serves it, runs the tests against it and stops it.
set -e
cd "$(dirname "$0")"
root=$PWD run=$PWD/.run
export PORT=${PORT:-8080} FASTCGI_PORT=${FASTCGI_PORT:-9000}
dotnet build src/App.vbproj -nologo -v q
[ -f src/App_Data/nursing.db ] || cat src/App_Data/schema.sql stubs/seed.sql | sqlite3 src/App_Data/nursing.db
mkdir -p "$run/logs"
cat > "$run/nginx.conf" <<CONF
pid nginx.pid;
error_log logs/error.log;
events {}
http {
    access_log logs/access.log;
    client_body_temp_path temp; fastcgi_temp_path temp; proxy_temp_path temp;
    server {
        listen 127.0.0.1:$PORT;
        root $root/src;
        location / {
            fastcgi_pass 127.0.0.1:$FASTCGI_PORT;
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
        }
    }
}
CONF
PATH=$root/stubs:$PATH fastcgi-mono-server4 /applications=/:$root/src /socket=tcp:127.0.0.1:$FASTCGI_PORT > "$run/logs/fastcgi.log" 2>&1 &
trap 'kill $! 2>/dev/null; nginx -p "$run" -c nginx.conf -s stop 2>/dev/null' EXIT
nginx -p "$run" -c nginx.conf
echo "Serving http://127.0.0.1:$PORT/"
if [ "$1" = test ]; then
    SITE_URL=http://127.0.0.1:$PORT/ NURSING_DB=$root/src/App_Data/nursing.db dotnet test tests/App.Tests.vbproj -nologo
else
    wait
fi
