#!/bin/bash
# Builds the site, lays it out under JobApplicationSystemUI/src (assemblies in its bin/),
# creates the SQLite database when it is absent, and serves it with fastcgi-mono-server4 behind
# nginx on 127.0.0.1:$PORT (default 8080) until stopped (Ctrl-C or SIGTERM).
set -e
cd "$(dirname "$0")"
ROOT=$PWD
PORT=${PORT:-8080}
FCGI_PORT=${FCGI_PORT:-$((PORT + 1000))}
SITE=$ROOT/JobApplicationSystemUI/src
RUN=$ROOT/.run/$PORT
# The PDF reports take their font from fonts-dejavu-core.
dpkg -s fonts-dejavu-core >/dev/null 2>&1 || { apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq fonts-dejavu-core >/dev/null; }
[ "$SKIP_BUILD" = 1 ] || dotnet build JobApplicationSystemUI/src/JobApplicationSystemUI.vbproj -nologo -v q >/dev/null
mkdir -p "$SITE/bin" "$RUN/tmp"
cp JobApplicationSystemUI/src/bin/Debug/net48/*.dll "$SITE/bin/"
# DATA_DIR (optional) names another App_Data folder, e.g. a scratch one for the tests: the site is then
# served from $RUN/site, a view of the site root made of links, whose App_Data is that folder (and
# whose bin/ is a copy, so that a later build does not restart this instance).
DATA=${DATA_DIR:-$SITE/App_Data}
DB=$DATA/JobApplication.db
if [ ! -f "$DB" ]; then
  mkdir -p "$DATA"
  sqlite3 "$DB" < "$SITE/App_Data/schema.sql"
  sqlite3 "$DB" < "$SITE/App_Data/sample.sql"
fi
if [ -n "$DATA_DIR" ]; then
  rm -rf "$RUN/site"
  mkdir -p "$RUN/site"
  for f in "$SITE"/*; do
    case "$(basename "$f")" in
      App_Data) ;;
      bin) cp -r "$f" "$RUN/site/bin" ;;
      *) ln -s "$f" "$RUN/site/" ;;
    esac
  done
  ln -s "$(cd "$DATA" && pwd)" "$RUN/site/App_Data"
  SITE=$RUN/site
fi
cat > "$RUN/nginx.conf" <<CONF
daemon off;
worker_processes 1;
pid $RUN/nginx.pid;
error_log $RUN/nginx-error.log;
events { worker_connections 256; }
http {
  access_log off;
  client_body_temp_path $RUN/tmp/body;
  fastcgi_temp_path $RUN/tmp/fastcgi;
  proxy_temp_path $RUN/tmp/proxy;
  uwsgi_temp_path $RUN/tmp/uwsgi;
  scgi_temp_path $RUN/tmp/scgi;
  include /etc/nginx/mime.types;
  server {
    listen 127.0.0.1:$PORT;
    root $SITE;
    # The start page is the default document; it is sent by its address, so that its relative links
    # and its form's action resolve from its own folder.
    location = / {
      return 302 "/Menu%20Panels/StartMobile.aspx";
    }
    location / {
      fastcgi_pass 127.0.0.1:$FCGI_PORT;
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
    }
  }
}
CONF
export MONO_IOMAP=all
# Pages compile under $TMPDIR; a folder of this instance's own keeps sites served at once apart.
export TMPDIR=$RUN/aspnet
mkdir -p "$TMPDIR"
fastcgi-mono-server4 /applications=/:"$SITE" /socket=tcp:127.0.0.1:$FCGI_PORT > "$RUN/fastcgi.log" 2>&1 &
FCGI=$!
nginx -c "$RUN/nginx.conf" &
NGINX=$!
trap 'kill $NGINX $FCGI 2>/dev/null; wait' EXIT INT TERM
echo "Sign in at http://127.0.0.1:$PORT/Security/SignInMobile.aspx"
wait $NGINX
