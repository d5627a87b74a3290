#!/usr/bin/env bash
# Installs what is missing, builds, loads the database with the sample data and starts the site;
# "bash start.sh test" then runs the tests against it. PORT (8080 unless set) is the site's port.
set -euo pipefail
cd "$(dirname "$0")"
root=$PWD run=$PWD/.run port=${PORT:-8080} fcgi=${FCGI_PORT:-9000}

missing=""
for p in curl mono-complete mono-fastcgi-server4 nginx-light mariadb-server libjs-jquery libjs-jquery-ui libjs-jquery-ui-theme-cupertino; do
    dpkg -s "$p" >/dev/null 2>&1 || missing="$missing $p"
done
if [ -n "$missing" ]; then
    apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $missing >/dev/null
fi

# jQuery, jQuery UI and its cupertino theme, where the page links them
mkdir -p src/jqueryui/js src/jqueryui/css/cupertino
cp /usr/share/javascript/jquery/jquery.js src/jqueryui/js/jquery-1.9.0.js
cp /usr/share/javascript/jquery-ui/jquery-ui.js src/jqueryui/js/jquery-ui-1.10.0.custom.js
cp /usr/share/javascript/jquery-ui-themes/cupertino/jquery-ui.css src/jqueryui/css/cupertino/jquery-ui-1.10.0.custom.css
cp -r /usr/share/javascript/jquery-ui-themes/cupertino/images src/jqueryui/css/cupertino/

dotnet build src/App.vbproj -nologo -v q

if ! mysqladmin ping >/dev/null 2>&1; then
    (mysqld_safe >/dev/null 2>&1 &)
    for _ in $(seq 60); do mysqladmin ping >/dev/null 2>&1 && break; sleep 1; done
fi
mysql -uroot -e "CREATE DATABASE IF NOT EXISTS nsmed; CREATE USER IF NOT EXISTS nsmed@localhost IDENTIFIED BY 'nsmed'; GRANT ALL ON nsmed.* TO nsmed@localhost;"
cat db/schema.sql db/sample.sql | mysql -uroot nsmed

# The site: the Mono fastcgi server behind nginx, both ended first where an earlier run started them.
mkdir -p "$run"
[ -f "$run/nginx.pid" ] && kill "$(cat "$run/nginx.pid")" 2>/dev/null || true
[ -f "$run/fcgi.pid" ] && kill "$(cat "$run/fcgi.pid")" 2>/dev/null && sleep 2 || true
PATH="$root/stubs:$PATH" nohup fastcgi-mono-server4 /applications=/:"$root/src" /socket=tcp:127.0.0.1:$fcgi >"$run/fcgi.log" 2>&1 &
echo $! >"$run/fcgi.pid"
sed "s|@RUN@|$run|g; s|@SITE@|$root/src|; s|@PORT@|$port|; s|@FCGI@|$fcgi|" stubs/nginx.conf >"$run/nginx.conf"
nginx -c "$run/nginx.conf"
url=http://127.0.0.1:$port/NSMedicineAccept.aspx
for _ in $(seq 90); do curl -sf -o /dev/null "$url" && break; sleep 1; done
echo "The page: $url"

if [ "${1:-}" = test ]; then
    PORT=$port dotnet test tests/Tests.vbproj -nologo
fi
