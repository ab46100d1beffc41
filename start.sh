#!/usr/bin/env bash
# Builds the site where needed and serves it on http://127.0.0.1:$PORT/ until stopped (Ctrl-C),
# through fastcgi-mono-server4 behind nginx. SITE, PORT and FASTCGI_PORT may be set.
set -e
cd "$(dirname "$0")"
site=$(realpath "${SITE:-src}") port=${PORT:-8080} fastcgi_port=${FASTCGI_PORT:-9000}
[ -d node_modules/jquery ] || npm install --no-audit --no-fund
dotnet build -nologo -v q src/App.vbproj
dir=$(mktemp -d)
trap 'kill $(jobs -p) 2>/dev/null; wait; rm -rf "$dir"' EXIT
trap 'exit' INT TERM
sed -e "s|@DIR@|$dir|g; s|@SITE@|$site|; s|@PORT@|$port|; s|@FASTCGI_PORT@|$fastcgi_port|" nginx.conf > "$dir/nginx.conf"
fastcgi-mono-server4 /applications=/:"$site"/ /socket=tcp:127.0.0.1:"$fastcgi_port" &
nginx -e stderr -c "$dir/nginx.conf" -g 'daemon off;' &
echo "Serving http://127.0.0.1:$port/error/customerror.aspx"
wait
