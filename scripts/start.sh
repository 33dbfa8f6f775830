#!/bin/sh
# Builds the site, lays it out in ./site and serves it on http://127.0.0.1:8080/ with
# fastcgi-mono-server4 behind nginx, after starting the stand-in database.
# "sh scripts/start.sh stop" stops the site.
set -e
cd "$(dirname "$0")/.."
top=$(pwd)
run=$top/.run
site=$top/site

stop() {
    [ -f "$run/nginx.pid" ] && nginx -p "$run" -c "$run/nginx.conf" -s stop 2>/dev/null || true
    [ -f "$run/fastcgi.pid" ] && kill "$(cat "$run/fastcgi.pid")" 2>/dev/null || true
    rm -f "$run/fastcgi.pid"
}
if [ "$1" = "stop" ]; then stop; echo "Site stopped."; exit 0; fi

if ! command -v mono >/dev/null || ! command -v fastcgi-mono-server4 >/dev/null || ! command -v nginx >/dev/null \
    || ! command -v mysqld >/dev/null || ! command -v xvfb-run >/dev/null; then
    apt-get update -qq
    DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-complete mono-fastcgi-server4 nginx-light mariadb-server xvfb xauth >/dev/null
fi
sh stubs/database/start-db.sh
dotnet build CyberCafe.sln -v q -nologo -clp:"ErrorsOnly;NoSummary"

stop
rm -rf "$site" && mkdir -p "$site/bin/bg" "$site/Config" "$site/Mobile" "$site/Service" "$site/Desktop" "$run/logs"
for p in Root Global AppCode Mobile Service Desktop; do cp CyberCafe.$p/bin/Debug/*.dll "$site/bin/"; done
cp CyberCafe.AppCode/bin/Debug/bg/*.dll "$site/bin/bg/"
cp CyberCafe.Root/*.aspx CyberCafe.Global/Global.asax CyberCafe.Global/Web.config "$site/"
cp CyberCafe.Root/Config/* stubs/database/LiteApp.config "$site/Config/"
cp CyberCafe.Mobile/*.aspx "$site/Mobile/"
cp CyberCafe.Service/*.aspx "$site/Service/"
cp CyberCafe.Desktop/*.aspx "$site/Desktop/"
cp -r CyberCafe.Desktop/images "$site/"

cat > "$run/nginx.conf" <<CONF
pid $run/nginx.pid;
error_log $run/logs/error.log;
events {}
http {
    access_log $run/logs/access.log;
    client_body_temp_path $run/body;
    fastcgi_temp_path $run/fastcgi;
    proxy_temp_path $run/proxy;
    server {
        listen 127.0.0.1:8080;
        root $site;
        index Default.aspx;
        location ~ \.(jpg|png|gif|css)\$ { }
        location / {
            fastcgi_pass 127.0.0.1:9000;
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
        }
    }
}
CONF
MONO_IOMAP=all nohup fastcgi-mono-server4 /applications=/:"$site" /socket=tcp:127.0.0.1:9000 >"$run/logs/fastcgi.log" 2>&1 &
echo $! > "$run/fastcgi.pid"
nginx -p "$run" -c "$run/nginx.conf"
for i in $(seq 1 60); do
    curl -sf -o /dev/null -A "Mozilla/5.0 (Windows NT 10.0)" http://127.0.0.1:8080/Config.aspx && break
    sleep 1
done
echo "Site: http://127.0.0.1:8080/  (stop it with: sh scripts/start.sh stop)"
