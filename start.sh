#!/bin/bash
# ./start.sh       build if needed, create the database if absent, start the site on 127.0.0.1:$B2B_PORT
#                  (default 8080) with fastcgi-mono-server4 behind nginx, the SMTP and TDS stand-ins
# ./start.sh stop  stop what it started
set -e
root=$(cd "$(dirname "$0")" && pwd)
WEBROOT=$root/002_solteTec/site
RUN_DIR=$root/.run
HTTP_PORT=${B2B_PORT:-8080}
FCGI_PORT=${B2B_FCGI_PORT:-$((HTTP_PORT + 1000))}
SMTP_PORT=${B2B_SMTP_PORT:-2525}
TDS_PORT=${B2B_TDS_PORT:-14330}
export MONO_IOMAP=all PATH="$root/stubs:$PATH"

stop() {
    for f in nginx fastcgi smtp tds; do
        [ -f "$RUN_DIR/$f.pid" ] || continue
        pid=$(cat "$RUN_DIR/$f.pid"); kill "$pid" 2>/dev/null || true
        for i in $(seq 1 50); do kill -0 "$pid" 2>/dev/null || break; sleep 0.2; done
        kill -9 "$pid" 2>/dev/null || true
        rm -f "$RUN_DIR/$f.pid"
    done
}

start() {
    [ -f "$WEBROOT/bin/b2b.Web.dll" ] || "$root/build.sh"
    if [ ! -f "$WEBROOT/App_Data/b2b.db" ]; then
        sed '/^[Gg][Oo]\s*$/d' "$root/002_solteTec/src/Upgrade.sql" | sqlite3 "$WEBROOT/App_Data/b2b.db"
    fi
    mkdir -p "$RUN_DIR/logs" "$RUN_DIR/tmp" "$RUN_DIR/mail/tmp" "$RUN_DIR/mail/new" "$RUN_DIR/mail/cur"
    cat > "$RUN_DIR/nginx.conf" <<CONF
daemon on;
user $(id -un) $(id -gn);
worker_processes 1;
pid $RUN_DIR/nginx.pid;
error_log $RUN_DIR/logs/error.log warn;
events { worker_connections 256; }
http {
  include /etc/nginx/mime.types;
  access_log $RUN_DIR/logs/access.log;
  client_body_temp_path $RUN_DIR/tmp/body;  fastcgi_temp_path $RUN_DIR/tmp/fastcgi;
  proxy_temp_path $RUN_DIR/tmp/proxy;  uwsgi_temp_path $RUN_DIR/tmp/uwsgi;  scgi_temp_path $RUN_DIR/tmp/scgi;
  client_max_body_size 50m;
  server {
    listen 127.0.0.1:$HTTP_PORT;
    root $WEBROOT;
    index index.html index.aspx Default.aspx;
    if (\$host ~* "^(www\.)?\w+\.localhost\$") { rewrite ^/\$ /dns/default.aspx last; }
    location ~* ^/(bin|app_data|app_code|obj)(/|\$) { return 404; }
    location ~ ^(?<dir>.*/)index\.html\$ { try_files \$uri \${dir}index.aspx; }
    location ~* \.(html?|css|js|gif|jpe?g|png|swf|txt|ico)\$ { try_files \$uri @mono; }
    location / { try_files /nonexistent @mono; }
    location @mono {
      include /etc/nginx/fastcgi_params;
      fastcgi_param HTTP_HOST \$host:\$server_port;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_pass 127.0.0.1:$FCGI_PORT;
    }
  }
}
CONF
    setsid fastcgi-mono-server4 --applications=/:"$WEBROOT" --socket=tcp:127.0.0.1:$FCGI_PORT \
        --printlog --loglevels=Standard > "$RUN_DIR/logs/fastcgi.log" 2>&1 < /dev/null &
    echo $! > "$RUN_DIR/fastcgi.pid"
    setsid /usr/bin/python3 -m aiosmtpd -n -l 127.0.0.1:$SMTP_PORT -c aiosmtpd.handlers.Mailbox "$RUN_DIR/mail" \
        > "$RUN_DIR/logs/smtp.log" 2>&1 < /dev/null &
    echo $! > "$RUN_DIR/smtp.pid"
    if [ -f "$root/stubs/tds/bin/tds.exe" ]; then
        setsid mono "$root/stubs/tds/bin/tds.exe" 127.0.0.1 $TDS_PORT "$WEBROOT/App_Data/b2b.db" \
            > "$RUN_DIR/logs/tds.log" 2>&1 < /dev/null &
        echo $! > "$RUN_DIR/tds.pid"
    fi
    nginx -p "$RUN_DIR" -c "$RUN_DIR/nginx.conf"
    for i in $(seq 1 300); do
        code=$(curl -s -o /dev/null -w '%{http_code}' "http://127.0.0.1:$HTTP_PORT/Admin/index.aspx" || true)
        case "$code" in 000|502|503) sleep 0.5 ;; *) echo "site on http://127.0.0.1:$HTTP_PORT/"; return 0 ;; esac
    done
    echo "the site did not answer" >&2; return 1
}

case "$1" in stop) stop ;; "") start ;; *) echo "usage: $0 [stop]" >&2; exit 2 ;; esac
