#!/usr/bin/env bash
# ./run.sh build | test | site | client   (see README.md)
set -eu
root=$(cd "$(dirname "$0")" && pwd)
site=$root/001_SilverlightApplication10Web
run=${RUN_DIR:-/tmp/photo-site}
export PATH=$root/stubs:$PATH

build() { dotnet build "$root/tests/Tests.vbproj" -nologo -v q; }

sql() { mariadb --socket="$run/db.sock" "$@"; }

start_site() {
    mkdir -p "$run/tmp"
    [ -d "$run/db" ] || mariadb-install-db --user=root --datadir="$run/db" > "$run/mariadb-install.log"
    mariadbd --user=root --datadir="$run/db" --socket="$run/db.sock" --port=3306 --bind-address=127.0.0.1 \
        --skip-log-bin --old-mode=UTF8_IS_UTF8MB3,NO_NULL_COLLATION_IDS > "$run/mariadb.log" 2>&1 &
    echo $! > "$run/pids"
    for _ in $(seq 60); do sql -e 'SELECT 1' > /dev/null 2>&1 && break; sleep 1; done
    sql -e "CREATE DATABASE IF NOT EXISTS photo; CREATE USER IF NOT EXISTS photo@'127.0.0.1' IDENTIFIED BY 'photo';
            GRANT ALL ON photo.* TO photo@'127.0.0.1';"
    sql photo < "$site/Photos.sql"
    TMPDIR=$run/tmp fastcgi-mono-server4 /applications=/:"$site/src" /socket=tcp:127.0.0.1:9386 > "$run/fastcgi.log" 2>&1 &
    echo $! >> "$run/pids"
    nginx -p "$run" -e error.log -c "$site/nginx.conf"
    for _ in $(seq 120); do curl -sf http://localhost:2386/Default.aspx > /dev/null && return; sleep 1; done
    echo "the site did not answer; see $run/*.log" >&2
    return 1
}

stop_site() {
    nginx -p "$run" -e error.log -c "$site/nginx.conf" -s stop || true
    kill $(cat "$run/pids") 2> /dev/null || true
    wait
}

case "${1:-}" in
    build) build ;;
    test)
        build
        trap stop_site EXIT
        start_site
        mono ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe "$root/tests/bin/Debug/net48/Tests.dll" ;;
    site)
        trap stop_site EXIT
        start_site
        echo "serving http://localhost:2386/ (Ctrl-C stops it)"
        wait ;;
    client) exec mono "$root/002_SilverlightApplication10/src/bin/Debug/net48/SilverlightHost.exe" ;;
    *) echo "usage: $0 build | test | site | client" >&2; exit 2 ;;
esac
