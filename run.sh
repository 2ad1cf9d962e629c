#!/usr/bin/env bash
# Sets up and starts the page on this machine: ./run.sh start | ./run.sh test
# start: serves http://127.0.0.1:8080/CSSD_MarkRecallKits.aspx until stopped (Ctrl+C).
# test:  starts the same, runs the tests in tests/ against it, then stops what it started.
set -euo pipefail
mode=${1:-start}
root=$(cd "$(dirname "$0")" && pwd)
run=/tmp/cssd-run
mkdir -p "$run"
export DEBIAN_FRONTEND=noninteractive

# Debian packages: Mono (with fastcgi host), nginx and PostgreSQL 15.
if ! command -v mono >/dev/null || ! command -v fastcgi-mono-server4 >/dev/null ||
   ! command -v nginx >/dev/null || ! [ -x /usr/lib/postgresql/15/bin/postgres ]; then
    apt-get update -q
    apt-get install -y -q mono-devel mono-fastcgi-server4 nginx-light postgresql
fi

# PostgreSQL: the cluster 15 main, the role and database cas, and the schema.
pg_started=""
if ! pg_lsclusters -h | grep -q '^15 *main .* online'; then
    pg_ctlcluster 15 main start
    pg_started=1
fi
psql_admin() { runuser -u postgres -- psql -q -v ON_ERROR_STOP=1 -tAc "$1"; }
[ "$(psql_admin "SELECT 1 FROM pg_roles WHERE rolname = 'cas'")" = 1 ] ||
    psql_admin "CREATE ROLE cas LOGIN PASSWORD 'cas'"
[ "$(psql_admin "SELECT 1 FROM pg_database WHERE datname = 'cas'")" = 1 ] ||
    psql_admin "CREATE DATABASE cas OWNER cas"
PGPASSWORD=cas psql -q -v ON_ERROR_STOP=1 -h localhost -U cas -d cas -f "$root/src/App_Data/Schema.sql"

# Front-end libraries, the build, and the sign-in stand-in beside the page.
(cd "$root/src" && npm ci --no-audit --no-fund)
dotnet build "$root/src/App.vbproj" -nologo -v q
cp "$root/stubs/Login.aspx" "$root/src/Login.aspx"

# The host: Mono's FastCGI server (stubs/ first on its PATH for vbnc) behind nginx.
rm -rf /tmp/*-temp-aspnet-*
PATH="$root/stubs:$PATH" fastcgi-mono-server4 /applications=/:"$root/src" \
    /socket=tcp:127.0.0.1:9000 >"$run/fastcgi.log" 2>&1 &
fastcgi_pid=$!
cat >"$run/nginx.conf" <<CONF
daemon off;
user root;
pid $run/nginx.pid;
error_log $run/nginx-error.log;
events {}
http {
    access_log off;
    server {
        listen 127.0.0.1:8080;
        root $root/src;
        location / {
            fastcgi_pass 127.0.0.1:9000;
            include /etc/nginx/fastcgi_params;
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_param PATH_INFO "";
        }
    }
}
CONF
nginx -c "$run/nginx.conf" &
nginx_pid=$!

stop() {
    kill "$nginx_pid" "$fastcgi_pid" 2>/dev/null || true
    wait "$nginx_pid" "$fastcgi_pid" 2>/dev/null || true
    if [ -n "$pg_started" ]; then pg_ctlcluster 15 main stop; fi
}
trap stop EXIT

# The first request compiles the sign-in page: wait until it answers.
for _ in $(seq 1 120); do
    curl -sf -o /dev/null http://127.0.0.1:8080/Login.aspx && break
    sleep 1
done
curl -sf -o /dev/null http://127.0.0.1:8080/Login.aspx

case "$mode" in
    test)
        dotnet test "$root/tests/Tests.vbproj" -nologo
        ;;
    *)
        echo "Serving http://127.0.0.1:8080/CSSD_MarkRecallKits.aspx (Ctrl+C stops)"
        wait "$fastcgi_pid"
        ;;
esac
