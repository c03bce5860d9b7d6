#!/bin/bash
# ./run.sh start: installs what is missing, starts PostgreSQL, creates the database where it is
# missing, builds, and serves the site until interrupted.
# ./run.sh test: the same, then runs the tests against the site and stops what it started.
set -eo pipefail
cd "$(dirname "$0")"
root=$PWD
port=${PORT:-8080}
fastcgi_port=${FASTCGI_PORT:-9000}

if ! command -v mono >/dev/null || ! command -v fastcgi-mono-server4 >/dev/null || ! command -v nginx >/dev/null || ! compgen -G '/usr/lib/postgresql/*/bin/postgres' >/dev/null; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y mono-devel mono-fastcgi-server4 nginx postgresql
fi

cluster=$(pg_lsclusters -h | head -n 1 | cut -d ' ' -f 1,2)
if ! pg_lsclusters -h | head -n 1 | grep -q online; then
    # A server that was killed leaves its socket lock behind, and a new process may have its PID.
    rm -f /var/run/postgresql/.s.PGSQL.*
    pg_ctlcluster $cluster start
fi
if [ "$(runuser -u postgres -- psql -tAc "SELECT 1 FROM pg_database WHERE datname = 'linkedpasswordlists'")" != 1 ]; then
    runuser -u postgres -- psql -c "CREATE ROLE linkedpasswordlists LOGIN PASSWORD 'linkedpasswordlists'" || true
    runuser -u postgres -- createdb -O linkedpasswordlists linkedpasswordlists
    for file in schema sample; do
        PGPASSWORD=linkedpasswordlists psql -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -U linkedpasswordlists linkedpasswordlists -f src/App_Data/$file.sql
    done
fi

dotnet build src/App.vbproj

temp=$(mktemp -d)
trap 'kill $(jobs -p) 2>/dev/null; rm -rf "$temp"' EXIT
cat > "$temp/nginx.conf" <<CONF
pid $temp/nginx.pid;
error_log $temp/error.log;
daemon off;
events {}
http {
    access_log off;
    client_body_temp_path $temp;
    fastcgi_temp_path $temp;
    proxy_temp_path $temp;
    uwsgi_temp_path $temp;
    scgi_temp_path $temp;
    server {
        listen 127.0.0.1:$port;
        root $root/src;
        charset utf-8;
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_pass 127.0.0.1:$fastcgi_port;
        }
    }
}
CONF
PATH=$root/stubs:$PATH fastcgi-mono-server4 /applications=/:"$root/src" /socket=tcp:127.0.0.1:$fastcgi_port >"$temp/fastcgi.log" 2>&1 &
nginx -c "$temp/nginx.conf" &
address=http://127.0.0.1:$port/passwords/templates/default.aspx
for i in $(seq 120); do
    curl -sf -o /dev/null "$address" && break
    sleep 1
done

case "$1" in
    test)
        SITE=http://127.0.0.1:$port dotnet test tests | tee "$temp/test.log" && status=0 || status=$?
        sed -n 's/.*Failed: *\([0-9]*\), Passed: *\([0-9]*\).*/\2 passed, \1 failed/p' "$temp/test.log"
        exit $status ;;
    *)
        echo "The site is at $address"
        wait ;;
esac
