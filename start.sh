#!/usr/bin/env bash
# Builds the site and serves it on http://127.0.0.1:PORT/logins/loginad.aspx until Ctrl-C.
# Usage: ./start.sh PORT [WEBROOT]. WEBROOT defaults to src/; another folder gets a copy of the
# site's files and keeps its own App_Data (database and directory accounts).
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
port=${1:?usage: ./start.sh PORT [WEBROOT]}
root=${2:-$here/src}
dotnet build "$here/src/App.vbproj" -nologo -v q -clp:NoSummary >&2
mkdir -p "$root/App_Data"
root=$(cd "$root" && pwd)
if [ "$root" != "$here/src" ]; then
    cp -r "$here/src/web.config" "$here/src/Global.asax" "$here/src/bin" "$root/"
fi
[ -f "$root/App_Data/database.db" ] || sqlite3 "$root/App_Data/database.db" < "$here/src/App_Data/schema.sql"
touch "$root/App_Data/directory.txt"

run=$(mktemp -d)
cat > "$run/nginx.conf" <<CONF
user $(id -un);
daemon off;
pid $run/nginx.pid;
error_log $run/error.log;
events {}
http {
    access_log off;
    client_body_temp_path $run;
    fastcgi_temp_path $run;
    server {
        listen 127.0.0.1:$port;
        root $root;
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_param PATH_INFO "";
            fastcgi_pass unix:$run/fastcgi.sock;
        }
    }
}
CONF
fastcgi-mono-server4 /applications=/:"$root" /socket=unix:"$run/fastcgi.sock" &
fastcgi=$!
nginx -c "$run/nginx.conf" -p "$run" 2>/dev/null &
nginx=$!
trap 'kill $fastcgi $nginx 2>/dev/null; rm -rf "$run"' EXIT
trap 'exit 0' INT TERM
echo "Serving http://127.0.0.1:$port/logins/loginad.aspx" >&2
wait
