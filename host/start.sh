#!/usr/bin/env bash
# Installs what a new machine lacks, builds, starts the database and serves src/ with Mono's
# fastcgi-mono-server4 behind nginx on 127.0.0.1:$WMSPDA_PORT (8080 by default).
set -e
root=$(cd "$(dirname "$0")/.." && pwd)
port=${WMSPDA_PORT:-8080}
run=/tmp/wmspda
if ! command -v fastcgi-mono-server4 >/dev/null || ! command -v mcs >/dev/null || [ ! -x /usr/sbin/nginx ] \
   || [ ! -e /usr/lib/mono/4.5/System.Web.Extensions.dll ] || [ ! -e /usr/lib/mono/4.5/System.Data.dll ]; then
    apt-get update -qq
    DEBIAN_FRONTEND=noninteractive apt-get install -y -qq nginx-light mono-fastcgi-server4 mono-mcs mono-runtime \
        libmono-system-web4.0-cil libmono-system-data4.0-cil libmono-system-web-extensions4.0-cil >/dev/null
fi
dotnet build "$root/src/WMSPDA.vbproj" -nologo -v q
source "$root/db/setup.sh"

# Stop a site started before, then start the Mono FastCGI server and nginx.
[ -f $run/nginx.pid ] && /usr/sbin/nginx -c $run/nginx.conf -s stop 2>/dev/null || true
[ -f $run/mono.pid ] && kill "$(cat $run/mono.pid)" 2>/dev/null || true
rm -rf $run && mkdir -p $run
sed -e "s|@PORT@|$port|g" -e "s|@SITE@|$root/src|g" -e "s|@RUN@|$run|g" "$root/host/nginx.conf" > $run/nginx.conf
nohup fastcgi-mono-server4 /applications=/:"$root/src" /socket=unix:$run/fastcgi.sock > $run/mono.log 2>&1 &
echo $! > $run/mono.pid
for i in $(seq 50); do [ -S $run/fastcgi.sock ] && break; sleep 0.2; done
chmod 666 $run/fastcgi.sock
/usr/sbin/nginx -c $run/nginx.conf
echo "WMSPDA is served at http://127.0.0.1:$port/"
