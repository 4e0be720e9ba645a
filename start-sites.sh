#!/bin/sh
# Serves the homeport site (002_McmsHomeport) at http://127.0.0.1:8080/MCMS/McmsHomeport/McmsHomeport.aspx
# and the library's example (003_NorriTo/example) at http://127.0.0.1:8080/NorriTo/, with the content
# repository that CMS_REPOSITORY names (run/repository.xml, made from the sample, if it names none).
top=$(cd "$(dirname "$0")" && pwd)
mkdir -p "$top/run/nginx/temp"
[ -f "$top/run/repository.xml" ] || cp "$top/stubs/sample/cms/repository.xml" "$top/run/repository.xml"
export CMS_REPOSITORY="${CMS_REPOSITORY:-$top/run/repository.xml}"
fastcgi-mono-server4 /applications=/MCMS/McmsHomeport:"$top/002_McmsHomeport/src",/NorriTo:"$top/003_NorriTo/example" \
  /socket=tcp:127.0.0.1:9000 > "$top/run/fastcgi.log" 2>&1 &
trap 'kill $! 2>/dev/null' EXIT INT TERM
nginx -p "$top/run/nginx" -c "$top/hosting/nginx.conf"
