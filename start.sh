#!/usr/bin/env bash
# Starts the program with the stand-ins it needs: MariaDB for the YunApp shop database, the SQL
# Server stand-in (stubs/SqlServer) on 127.0.0.1:1433 and the order API stand-in (stubs/OrderApi)
# on 127.0.0.1:18080. Their data lives in ~/.syncorders (delete it to start again from the demo
# data). Without a DISPLAY the program runs under Xvfb.
set -eu
cd "$(dirname "$0")"
bash install.sh
bash build.sh
bash stubs/YunApp/mariadb.sh
data="$HOME/.syncorders"; mkdir -p "$data"
[ -f "$data/orders.json" ] || cp stubs/OrderApi/orders.json "$data/orders.json"
pw=$(grep -o 'PW2014 As String = "[^"]*"' src/ModuleMain.vb | cut -d'"' -f2)
mono stubs/SqlServer/bin/Release/SqlServerStub.exe --port 1433 --data "$data/ds_shop.db" --user sa --password "$pw" \
  --sql src/Database/ds_shop.sql --sql stubs/OrderApi/shop-demo.sql &
sql=$!
mono stubs/OrderApi/bin/Release/OrderApiStub.exe --port 18080 --data "$data/orders.json" &
api=$!
trap 'kill $sql $api 2>/dev/null' EXIT
sleep 2
export MONO_IOMAP=all
cd src/bin/Release
if [ -n "${DISPLAY:-}" ]; then mono SyncOrders.exe; else xvfb-run -a -s "-screen 0 1280x1024x24" mono SyncOrders.exe; fi
