#!/usr/bin/env bash
# Starts the SQL Server stand-in (stubs/SqlServer, built by the solution build) in the background on
# 127.0.0.1:1433; its database file is stubs/SqlServer/data/ProductDB.db, made from
# 004_ProductWebSrv/src/ProductDB.sql on the first start. Log: /tmp/productsystem/sqlserver.log
set -e
root=$(cd "$(dirname "$0")/.." && pwd)
mkdir -p /tmp/productsystem
nohup dotnet "$root/stubs/SqlServer/bin/SqlServer.dll" "$root/004_ProductWebSrv/src/ProductDB.sql" \
    "$root/stubs/SqlServer/data/ProductDB.db" >/tmp/productsystem/sqlserver.log 2>&1 &
