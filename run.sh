#!/usr/bin/env bash
# Serves the insurance desk's page: PostgreSQL, fastcgi-mono-server4 on the web root, nginx in
# front of it on 127.0.0.1.
#   bash run.sh start  serves src/ on http://127.0.0.1:$PORT (8080) from the database insurance,
#                      created and loaded with db/schema.sql the first time; builds first when
#                      src/bin is missing
#   bash run.sh stop   stops what start started, but PostgreSQL
#   bash run.sh test   builds, serves a copy of src/ on port $TEST_PORT (8090) from the database
#                      $TEST_DB (insurance_test), freshly loaded with db/schema.sql and
#                      tests/data.sql, runs tests/ and stops what it started
set -eu
here=$(cd "$(dirname "$0")" && pwd)
export MONO_IOMAP=all

as_postgres() { runuser -u postgres -- "$@"; }

# Starts the Debian cluster when it is down and creates the page's role; prints "started" when
# it started the cluster.
database_up() {
    if ! pg_ctlcluster 15 main status >/dev/null 2>&1; then
        pg_ctlcluster 15 main start
        echo started
    fi
    as_postgres psql -qtAc "SELECT 1 FROM pg_roles WHERE rolname = 'insurance'" | grep -q 1 ||
        as_postgres psql -qc "CREATE ROLE insurance LOGIN PASSWORD 'insurance'" >&2
}

# Creates the database $1 owned by the page's role and loads the given SQL files into it.
load_database() {
    local db=$1; shift
    as_postgres createdb -O insurance "$db"
    for f in "$@"; do
        PGPASSWORD=insurance psql -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -U insurance -d "$db" -f "$f" >/dev/null
    done
}

# Serves the web root $1 on port $2, keeping its pid files, logs and nginx.conf in $3.
serve() {
    local root=$1 port=$2 dir=$3
    mkdir -p "$dir/tmp" "$root/App_Data"
    fastcgi-mono-server4 /applications=/:"$root" /socket=tcp:127.0.0.1:$((port + 1000)) \
        /logfile="$dir/fastcgi.log" >"$dir/fastcgi.out" 2>&1 &
    echo $! >"$dir/fastcgi.pid"
    cat >"$dir/nginx.conf" <<CONF
pid $dir/nginx.pid;
error_log $dir/nginx-error.log;
events {}
http {
    access_log off;
    client_body_temp_path $dir/tmp;
    fastcgi_temp_path $dir/tmp;
    server {
        listen 127.0.0.1:$port;
        root $root;
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_param PATH_INFO "";
            fastcgi_pass 127.0.0.1:$((port + 1000));
        }
    }
}
CONF
    nginx -c "$dir/nginx.conf"
    for _ in $(seq 120); do
        curl -sf -o /dev/null "http://127.0.0.1:$port/Insurance/InsAjaxRequest.aspx" && return 0
        sleep 1
    done
    echo "run.sh: the page did not answer on port $port; see $dir" >&2
    return 1
}

unserve() {
    local dir=$1
    [ -f "$dir/nginx.pid" ] && nginx -c "$dir/nginx.conf" -s stop 2>/dev/null || true
    [ -f "$dir/fastcgi.pid" ] && kill "$(cat "$dir/fastcgi.pid")" 2>/dev/null || true
    rm -f "$dir/nginx.pid" "$dir/fastcgi.pid"
}

case "${1:-}" in
start)
    [ -d "$here/src/bin" ] || dotnet build "$here/src/App.vbproj" -nologo -v q
    database_up >/dev/null
    as_postgres psql -lqtA | grep -q '^insurance|' || load_database insurance "$here/db/schema.sql"
    serve "$here/src" "${PORT:-8080}" "$here/.run/start"
    echo "Serving http://127.0.0.1:${PORT:-8080}/Insurance/InsAjaxRequest.aspx"
    ;;
stop)
    unserve "$here/.run/start"
    ;;
test)
    db=${TEST_DB:-insurance_test} port=${TEST_PORT:-8090} dir=$here/.run/test
    dotnet build "$here/src/App.vbproj" -nologo -v q
    started=$(database_up)
    trap 'unserve "$dir"; [ -z "$started" ] || pg_ctlcluster 15 main stop' EXIT
    as_postgres dropdb --if-exists "$db"
    load_database "$db" "$here/db/schema.sql" "$here/tests/data.sql"
    rm -rf "$dir/www" && mkdir -p "$dir/www"
    cp -r "$here/src/bin" "$here/src/web.config" "$dir/www/"
    sed -i "s/Database=insurance;/Database=$db;/" "$dir/www/web.config"
    serve "$dir/www" "$port" "$dir"
    INS_URL="http://127.0.0.1:$port/Insurance/InsAjaxRequest.aspx" INS_LOG="$dir/www/App_Data/error.log" \
        dotnet test "$here/tests/Tests.vbproj" -nologo
    ;;
*)
    echo "usage: bash run.sh start|stop|test" >&2
    exit 2
    ;;
esac
