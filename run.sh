#!/usr/bin/env bash
# ./run.sh start : install what is missing, build, make a fresh database and serve the site at
#                  http://127.0.0.1:8080/mobile/Obsalia/user/step2.aspx until Ctrl-C.
# ./run.sh test  : the same, then run the tests against it and stop.
# Both stop what they started by process id.
set -euo pipefail
mode=${1:-start}
root=$(cd "$(dirname "$0")" && pwd)
site="$root/src"
web_port=8080 fastcgi_port=9000 mail_port=2525

packages="mono-fastcgi-server4 mono-mcs nginx-light libmono-system-web-extensions4.0-cil libmono-sqlite4.0-cil sqlite3 python3-aiosmtpd"
missing=$(for p in $packages; do
    [ "$(dpkg-query -W -f='${Status}' "$p" 2>/dev/null)" = "install ok installed" ] || echo "$p"
done)
if [ -n "$missing" ]; then
    apt-get update -qq
    DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $missing >/dev/null
fi

dotnet build "$site/App.vbproj" -nologo -v q
rm -f "$site/App_Data/step2.sqlite"
sqlite3 "$site/App_Data/step2.sqlite" < "$site/App_Data/step2.sql"

run=$(mktemp -d)
pids=()
stop() {
    for pid in "${pids[@]}"; do kill "$pid" 2>/dev/null || true; done
    wait 2>/dev/null || true
    echo "stopped; mail received is in $run/mail.log"
}
trap stop EXIT
trap "exit 130" INT TERM

cat > "$run/nginx.conf" <<CONF
worker_processes 1;
pid $run/nginx.pid;
error_log $run/nginx-error.log;
events {}
http {
    access_log off;
    client_body_temp_path $run;
    proxy_temp_path $run;
    fastcgi_temp_path $run;
    server {
        listen 127.0.0.1:$web_port;
        root $site;
        location / {
            fastcgi_pass 127.0.0.1:$fastcgi_port;
            include /etc/nginx/fastcgi_params;
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_param PATH_INFO "";
        }
    }
}
CONF

/usr/bin/python3 -u -m aiosmtpd -n -l "127.0.0.1:$mail_port" > "$run/mail.log" 2>&1 &
pids+=($!)
fastcgi-mono-server4 /applications=/:"$site" /socket=tcp:127.0.0.1:$fastcgi_port > "$run/fastcgi.log" 2>&1 &
pids+=($!)
nginx -c "$run/nginx.conf" -g 'daemon off;' &
pids+=($!)

url="http://127.0.0.1:$web_port/mobile/Obsalia/user/step2.aspx"
for _ in $(seq 60); do
    curl -s -o /dev/null "$url" && break
    sleep 1
done

if [ "$mode" = test ]; then
    STEP2_URL="http://127.0.0.1:$web_port" STEP2_MAIL_LOG="$run/mail.log" dotnet test "$root/tests/Tests.vbproj" -nologo
else
    echo "serving $url (sign in at http://127.0.0.1:$web_port/mobile/Obsalia/Login.aspx); Ctrl-C stops"
    wait
fi
