#!/usr/bin/env bash
# ./run.sh builds and starts the site on http://127.0.0.1:8080/ (Ctrl-C stops it).
# ./run.sh test does the same on a fresh database, runs the tests in tests/ and stops what it started.
set -e
cd "$(dirname "$0")"
site=$PWD/src run=$PWD/.run db=$PWD/src/App_Data/app.db
[ "$1" != test ] || rm -f "$db"
dotnet build -nologo -v q src/App.vbproj
[ -f "$db" ] || cat src/App_Data/*.sql | sqlite3 "$db"
rm -rf "$run" && mkdir "$run"
trap 'kill $(jobs -p) 2>/dev/null' EXIT
/usr/bin/python3 -m aiosmtpd -n -l 127.0.0.1:2525 -c aiosmtpd.handlers.Mailbox "$run/mail" &
fastcgi-mono-server4 /applications=/:"$site"/ /socket=tcp:127.0.0.1:9000 >"$run/mono.log" 2>&1 &
cat >"$run/nginx.conf" <<CONF
daemon off;
pid $run/nginx.pid;
error_log $run/nginx.log;
events {}
http {
  access_log off;
  server {
    listen 127.0.0.1:8080;
    location / {
      root $site;
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_pass 127.0.0.1:9000;
    }
  }
}
CONF
nginx -c "$run/nginx.conf" &
for i in {1..120}; do
  [ "$(curl -s -o /dev/null -w '%{http_code}' http://127.0.0.1:8080/CydeTec/Login.aspx)" = 200 ] && break
  sleep 1
done
echo "Site: http://127.0.0.1:8080/CydeTec/User/MailFaxReceipt.aspx"
if [ "$1" = test ]; then dotnet test tests; else wait; fi
