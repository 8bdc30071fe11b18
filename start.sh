#!/usr/bin/env bash
# Construye y sirve el servicio en http://127.0.0.1:$PORT/wsmmonitoreo.asmx hasta que se detiene.
# Ajustes: PORT (8080, el mismo que la dirección del cliente ADirectory en src/Web.config),
# FASTCGI_PORT (9000).
set -euo pipefail
cd "$(dirname "$0")"
ROOT=$PWD
PORT=${PORT:-8080}
FASTCGI_PORT=${FASTCGI_PORT:-9000}
RUN=/tmp/wsmmmonitoreo-host
export MONO_IOMAP=all LD_LIBRARY_PATH="$ROOT/stubs/native/bin${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH}"

# Compilación: servicio y stand-ins
for p in src/wsmmmonitoreo.vbproj stubs/ADirectory/ADirectory.vbproj; do dotnet build "$p" -nologo -v q; done
mkdir -p stubs/native/bin
for l in advapi32 kernel32; do gcc -shared -fPIC -DCUENTAS="\"$ROOT/stubs/native/cuentas\"" -o "stubs/native/bin/lib$l.so" "stubs/native/$l.c"; done

# PostgreSQL: clúster, rol, base de datos y esquema
pg_lsclusters -h | grep -q . || pg_createcluster 15 main
pg_ctlcluster 15 main status >/dev/null || pg_ctlcluster 15 main start
psql_pg() { runuser -u postgres -- psql -qtA "$@"; }
[ "$(psql_pg -c "SELECT 1 FROM pg_roles WHERE rolname = 'monitoreo'")" = 1 ] ||
  psql_pg -c "CREATE ROLE monitoreo LOGIN PASSWORD 'monitoreo'"
[ "$(psql_pg -c "SELECT 1 FROM pg_database WHERE datname = 'monitoreo'")" = 1 ] ||
  psql_pg -c "CREATE DATABASE monitoreo OWNER monitoreo"
PGPASSWORD=monitoreo PGOPTIONS="-c client_min_messages=warning" psql -q -h 127.0.0.1 -U monitoreo -d monitoreo -f wsm_cn_graficacondicionesambientales/schema.sql

# Servidor: mono-fastcgi-server4 detrás de nginx, ambos en 127.0.0.1
rm -rf "$RUN"; mkdir -p "$RUN"
cat > "$RUN/nginx.conf" <<EOF
pid $RUN/nginx.pid;
error_log $RUN/error.log;
events {}
http {
    access_log off;
    client_body_temp_path $RUN;
    server {
        listen 127.0.0.1:$PORT;
        location / {
            root $ROOT/src;
            include $RUN/fastcgi.conf;
        }
        location /ADirectory/ {
            root $ROOT/stubs;
            include $RUN/fastcgi.conf;
        }
    }
}
EOF
cat > "$RUN/fastcgi.conf" <<EOF
include /etc/nginx/fastcgi_params;
fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
fastcgi_param PATH_INFO "";
fastcgi_pass 127.0.0.1:$FASTCGI_PORT;
EOF
trap 'kill $(jobs -p) 2>/dev/null' EXIT; trap 'exit 143' TERM INT
fastcgi-mono-server4 --applications="/:$ROOT/src/,/ADirectory:$ROOT/stubs/ADirectory/" --socket="tcp:127.0.0.1:$FASTCGI_PORT" --printlog &
nginx -c "$RUN/nginx.conf" -g 'daemon off;' &
echo "Sirviendo http://127.0.0.1:$PORT/wsmmonitoreo.asmx"
wait -n
