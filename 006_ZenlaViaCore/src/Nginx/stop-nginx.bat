#!/bin/sh
# Stops the nginx that start-nginx.bat started on this Nginx folder, as NginxService.StopNginx runs it.
cd "$(dirname "$0")" && [ -f logs/nginx.pid ] || exit 0
exec /usr/sbin/nginx -p "$PWD/" -c conf/nginx.conf -e logs/error.log -s stop
