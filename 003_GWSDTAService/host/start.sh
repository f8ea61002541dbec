#!/usr/bin/env bash
# Starts 003_GWSDTAService on 127.0.0.1: fastcgi-mono-server4 serves GWS.asmx, web.config and the
# built classes (bin/), nginx passes the partners' SOAP calls to it.
# Usage: 003_GWSDTAService/host/start.sh [stop]
# Settings: GWS_PORT (nginx, default 8445), GWS_FASTCGI_PORT (default 9445), CONFIGURATION (the
# build to serve, default Release), and, for the DTA database, ODBCINI and PGPORT (db/up.sh).
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
port=${GWS_PORT:-8445}
fport=${GWS_FASTCGI_PORT:-9445}
run=/tmp/gwsdtaservice-$port

if [ -f "$run/nginx.pid" ]; then nginx -c "$run/nginx.conf" -p "$run" -e "$run/nginx-error.log" -s stop || true; fi
if [ -f "$run/fastcgi.pid" ]; then kill "$(cat "$run/fastcgi.pid")" 2>/dev/null || true; rm -f "$run/fastcgi.pid"; fi
[ "${1:-}" = stop ] && exit 0

rm -rf "$run/app"; mkdir -p "$run/app/bin" "$run/tmp"
cp "$here/GWS.asmx" "$here/web.config" "$run/app/"
cp "$here/../src/bin/${CONFIGURATION:-Release}/"*.dll "$run/app/bin/"
sed -e "s#@RUN@#$run#g" -e "s#@PORT@#$port#g" -e "s#@FASTCGI_PORT@#$fport#g" "$here/nginx.conf.template" > "$run/nginx.conf"

export MONO_IOMAP=${MONO_IOMAP:-all}
nohup fastcgi-mono-server4 /applications=/:"$run/app/" /socket=tcp:127.0.0.1:$fport > "$run/fastcgi.log" 2>&1 &
echo $! > "$run/fastcgi.pid"
nginx -c "$run/nginx.conf" -p "$run" -e "$run/nginx-error.log"
echo "GWSDTAService: http://127.0.0.1:$port/GWS.asmx (logs in $run)"
