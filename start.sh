#!/bin/bash
# Starts ElreVo: the SQL Server stand-in (stubs/SqlServer), fastcgi-mono-server4 and nginx, all on 127.0.0.1,
# and serves http://127.0.0.1:$HTTP_PORT/ (8080 unless set). `./start.sh stop` stops what it started.
# SITE (the site folder, src/ unless set), RUN (pids, logs and the stand-in's data), SQL_PORT and FCGI_PORT may be set too.
set -e
cd "$(dirname "$0")"
root=$PWD
SITE=$(realpath "${SITE:-src}")
RUN=$(mkdir -p "${RUN:-run}" && realpath "${RUN:-run}")
HTTP_PORT=${HTTP_PORT:-8080}
SQL_PORT=${SQL_PORT:-1433}
FCGI_PORT=${FCGI_PORT:-9000}

stop() {
    for p in nginx fastcgi sqlserver; do
        [ -f "$RUN/$p.pid" ] && kill "$(cat "$RUN/$p.pid")" 2>/dev/null || true
        rm -f "$RUN/$p.pid"
    done
}
if [ "$1" = stop ]; then stop; exit 0; fi
stop

for p in src/ElreVo.vbproj stubs/SqlServer/SqlServer.vbproj; do
    dotnet build -nologo -v q "$p" > "$RUN/build.log" 2>&1 || { cat "$RUN/build.log"; exit 1; }
done
[ "$SITE" = "$root/src" ] || { mkdir -p "$SITE/bin"; cp src/bin/ElreVo.dll "$SITE/bin/"; }

setting() { sed -n "s/^$1=//p" "$SITE/setting.ini" | tr -d '\r'; }
mkdir -p "$RUN/tmp" "$RUN/data"
dotnet stubs/SqlServer/bin/SqlServer.dll --port "$SQL_PORT" --data "$RUN/data" --user "$(setting ServerUser)" \
    --password "$(setting ServerPass)" --scripts "$SITE/App_Data,$root/stubs/SqlServer" > "$RUN/sqlserver.log" 2>&1 &
echo $! > "$RUN/sqlserver.pid"

(cd "$SITE" && PATH="$root/stubs:$PATH" MONO_IOMAP=all exec fastcgi-mono-server4 /applications=/:"$SITE" \
    /socket=tcp:127.0.0.1:"$FCGI_PORT" > "$RUN/fastcgi.log" 2>&1) &
echo $! > "$RUN/fastcgi.pid"

cat > "$RUN/nginx.conf" <<CONF
daemon off;
pid $RUN/nginx.run.pid;
error_log $RUN/nginx.log;
events {}
http {
    access_log off;
    client_body_temp_path $RUN/tmp;
    fastcgi_temp_path $RUN/tmp;
    include /etc/nginx/mime.types;
    server {
        listen 127.0.0.1:$HTTP_PORT;
        root $SITE;
        index Default.aspx;
        location ~ (/(bin|obj|App_Data)/|\.(ini|vb|vbproj|resx)$) { deny all; }
        location ~ (\.aspx|\.axd|\.aspx/.*)$ {
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            # under tr-TR, Mono's FastCGI server would read HTTP_COOKIE as "Cookıe"; this name stays "Cookie"
            fastcgi_param HTTP_cookie \$http_cookie;
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_pass 127.0.0.1:$FCGI_PORT;
        }
        location = / { return 302 /Default.aspx; }
    }
}
CONF
nginx -c "$RUN/nginx.conf" > "$RUN/nginx.out" 2>&1 &
echo $! > "$RUN/nginx.pid"

for i in $(seq 1 120); do
    if curl -sf -o /dev/null "http://127.0.0.1:$HTTP_PORT/Cikis.aspx"; then
        echo "ElreVo: http://127.0.0.1:$HTTP_PORT/"
        exit 0
    fi
    sleep 1
done
echo "ElreVo did not start: see $RUN/*.log" >&2
exit 1
