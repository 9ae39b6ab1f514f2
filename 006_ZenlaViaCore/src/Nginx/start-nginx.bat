#!/bin/sh
# Starts nginx on this Nginx folder (conf/nginx.conf, html/, logs/, temp/), as NginxService.StartNginx runs it.
# Shipped under the name the program runs; on this machine it starts Debian's nginx (/usr/sbin/nginx).
cd "$(dirname "$0")" && mkdir -p logs temp && exec /usr/sbin/nginx -p "$PWD/" -c conf/nginx.conf -e logs/error.log
