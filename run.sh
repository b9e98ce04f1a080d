#!/bin/bash
# Builds the site and serves it on http://127.0.0.1:8080/ (nginx + Mono's FastCGI server), with
# smtp-sink taking the mail into var/mail/, until Ctrl-C. "./run.sh test" runs the tests instead.
set -e
cd "$(dirname "$0")"
root=$PWD
dotnet build src/App.vbproj
[ -f src/voting.mdb ] || sqlite3 src/voting.mdb < src/voting.sql
mkdir -p var/mail var/nginx
chmod 777 var/mail
cat > var/nginx.conf <<CONF
daemon off;
pid $root/var/nginx.pid;
events {}
http {
  client_body_temp_path $root/var/nginx/body;
  fastcgi_temp_path $root/var/nginx/fastcgi;
  proxy_temp_path $root/var/nginx/proxy;
  uwsgi_temp_path $root/var/nginx/uwsgi;
  scgi_temp_path $root/var/nginx/scgi;
  server {
    listen 127.0.0.1:8080;
    root $root/src;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_param PATH_INFO "";
      fastcgi_pass 127.0.0.1:9000;
    }
  }
}
CONF
pids=()
trap 'kill "${pids[@]}" 2>/dev/null; wait' EXIT
smtp-sink -u nobody -d "$root/var/mail/%H%M%S." 127.0.0.1:25 10 & pids+=($!)
PATH="$root/stubs:$PATH" fastcgi-mono-server4 /applications=/:"$root/src" /socket=tcp:127.0.0.1:9000 & pids+=($!)
nginx -c "$root/var/nginx.conf" & pids+=($!)
if [ "$1" = test ]; then
  until curl -fso /dev/null http://127.0.0.1:8080/add_edit_voters.aspx; do sleep 1; done
  MAIL_DIR="$root/var/mail" DB_FILE="$root/src/voting.mdb" dotnet test tests
else
  wait
fi
