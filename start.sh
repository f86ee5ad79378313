#!/bin/bash
# Builds the site and starts MariaDB, fastcgi-mono-server4 and nginx in the background (pids in run/*.pid).
set -euo pipefail
cd "$(dirname "$0")"
ROOT=$(pwd)
RUN=$ROOT/run
URL=http://127.0.0.1:8080
alive() { [ -f "$RUN/$1.pid" ] && kill -0 "$(cat "$RUN/$1.pid")" 2>/dev/null; }

if alive fastcgi && alive nginx; then
    echo "Already running."
else
    dotnet build -nologo -v q src/App.vbproj
    dotnet build -nologo -v q stubs/Stubs.vbproj
    bash db/setup.sh
    mkdir -p "$RUN/nginx"
    if ! alive fastcgi; then
        MONO_IOMAP=all fastcgi-mono-server4 /applications=/:"$ROOT" /socket=tcp:127.0.0.1:9000 >"$RUN/fastcgi.log" 2>&1 &
        echo $! >"$RUN/fastcgi.pid"
    fi
    if ! alive nginx; then
        cat >"$RUN/nginx.conf" <<CONF
daemon off;
pid $RUN/nginx.pid;
error_log $RUN/nginx-error.log;
events {}
http {
    include /etc/nginx/mime.types;
    access_log $RUN/nginx-access.log;
    client_body_temp_path $RUN/nginx/body;
    fastcgi_temp_path $RUN/nginx/fastcgi;
    proxy_temp_path $RUN/nginx/proxy;
    scgi_temp_path $RUN/nginx/scgi;
    uwsgi_temp_path $RUN/nginx/uwsgi;
    server {
        listen 127.0.0.1:8080;
        root $ROOT;
        location / {
            fastcgi_pass 127.0.0.1:9000;
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
        }
    }
}
CONF
        nginx -c "$RUN/nginx.conf" >"$RUN/nginx.log" 2>&1 &
        echo $! >"$RUN/nginx.pid"
    fi
fi

for i in $(seq 120); do
    [ "$(curl -s -o /dev/null -m 60 -w '%{http_code}' $URL/stubs/Login.aspx)" = 200 ] && break
    sleep 1
done
[ "$(curl -s -o /dev/null -m 60 -w '%{http_code}' $URL/stubs/Login.aspx)" = 200 ] || { echo "The site did not answer; see run/*.log"; exit 1; }
echo "Sign in:  $URL/stubs/Login.aspx"
echo "The page: $URL/src/AddReduceStock_New.aspx?LangID=1&StaffID=1&StaffRoleID=1&InvenID=1 (LangID=2 for Thai)"
