#!/usr/bin/env bash
# Builds if needed, then serves SeltaRel, SSFPublic and the Favorites service stand-in on 127.0.0.1
# under fastcgi-mono-server4 and nginx, until Ctrl-C ends all it started.
# SCRATCH_DIR (default .run/) holds the stand-ins' data, the logs and nginx's files.
set -eu
root=$(cd "$(dirname "$0")" && pwd)
export SCRATCH_DIR=${SCRATCH_DIR:-$root/.run}
export MONO_IOMAP=all MONO_EVENTLOG_TYPE=local:$SCRATCH_DIR/eventlog
mkdir -p "$SCRATCH_DIR/nginx" "$SCRATCH_DIR/eventlog"
[ -f "$SCRATCH_DIR/licensees.xml" ] || cp "$root/stubs/SSFLicensing/licensees.xml" "$SCRATCH_DIR/"
[ -f "$root/001_SeltaRel/src/bin/SeltaRel.dll" ] && [ -f "$root/003_SSFPublic/src/bin/SSFPublic.dll" ] && [ -f "$root/stubs/FavoritesService/bin/FavoritesService.dll" ] ||
  dotnet build "$root/SeltaRel.slnx" >"$SCRATCH_DIR/build.log" || { cat "$SCRATCH_DIR/build.log"; exit 1; }

trap 'trap - EXIT; kill $(jobs -p) 2>/dev/null; wait; exit 0' INT TERM EXIT
servers=""
serve() { # name, web port, fastcgi port, site root, extra nginx lines
  fastcgi-mono-server4 /applications=/:"$4" /socket=tcp:127.0.0.1:$3 >"$SCRATCH_DIR/$1.log" 2>&1 &
  servers="$servers server { listen 127.0.0.1:$2; server_name 127.0.0.1; root $4; $5
    location / { index Default.aspx; fastcgi_pass 127.0.0.1:$3; include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO \"\"; fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name; } }"
  echo "$1: http://127.0.0.1:$2/"
}
serve SeltaRel 8081 9081 "$root/001_SeltaRel/src" \
  "location /aspnet_client/FavoritesServerControl/ { alias $root/002_FavoritesServerControl/src/aspnet_client/FavoritesServerControl/; }"
serve SSFPublic 8082 9082 "$root/003_SSFPublic/src" ""
serve FavoritesService 8083 9083 "$root/stubs/FavoritesService" ""
cat >"$SCRATCH_DIR/nginx/nginx.conf" <<CONF
$([ "$(id -u)" = 0 ] && echo "user root;")
daemon off; pid $SCRATCH_DIR/nginx/nginx.pid; error_log $SCRATCH_DIR/nginx/error.log;
events {}
http { include /etc/nginx/mime.types; access_log off; charset utf-8;
  client_body_temp_path $SCRATCH_DIR/nginx/body; fastcgi_temp_path $SCRATCH_DIR/nginx/fastcgi;
  proxy_temp_path $SCRATCH_DIR/nginx/proxy; uwsgi_temp_path $SCRATCH_DIR/nginx/uwsgi; scgi_temp_path $SCRATCH_DIR/nginx/scgi;
  $servers }
CONF
nginx -e "$SCRATCH_DIR/nginx/error.log" -p "$SCRATCH_DIR/nginx" -c "$SCRATCH_DIR/nginx/nginx.conf" &
wait
