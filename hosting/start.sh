#!/usr/bin/env bash
# Starts the server side: the SQL Server stand-in (stubs/), then the ASP.NET host, fastcgi-mono-server4
# behind nginx, with 004 at http://localhost/ProductWebSrv/Products.asmx and 002 under
# http://localhost/ProductWebApp/. Runs again without harm; what already listens is left as it is.
set -e
root=$(cd "$(dirname "$0")/.." && pwd)
run=/tmp/productsystem
mkdir -p "$run"
listening() { ss -ltn "sport = :$1" | grep -q LISTEN; }
waitfor() { for i in $(seq 1 60); do listening "$1" && return 0; sleep 1; done; echo "port $1 did not open" >&2; return 1; }
if [ -x "$root/stubs/setup.sh" ] || [ -f "$root/stubs/setup.sh" ]; then bash "$root/stubs/setup.sh"; fi
if [ -f "$root/stubs/start-sqlserver.sh" ] && ! listening 1433; then bash "$root/stubs/start-sqlserver.sh"; waitfor 1433; fi
if ! listening 9000; then
    nohup fastcgi-mono-server4 --applications=/ProductWebSrv:"$root/004_ProductWebSrv/src",/ProductWebApp:"$root/002_ProductWebApp/src" \
        --socket=tcp:127.0.0.1:9000 >"$run/fastcgi.log" 2>&1 &
    waitfor 9000
fi
listening 80 || nginx -c "$root/hosting/nginx.conf"
waitfor 80
