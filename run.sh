#!/usr/bin/env bash
# Installs what the page needs, creates and loads the databases, builds, and serves
# http://127.0.0.1:8080/AddMultiMaterials.aspx until stopped (Ctrl+C).
# "bash run.sh test" does the same, runs the tests in tests/ instead, and stops what it started.
set -euo pipefail
cd "$(dirname "$0")"
root=$PWD
if ! command -v fastcgi-mono-server4 >/dev/null || ! command -v mcs >/dev/null || ! command -v nginx >/dev/null || ! command -v mariadb >/dev/null; then
    apt-get update -q
    DEBIAN_FRONTEND=noninteractive apt-get install -y -q mono-fastcgi-server4 mono-mcs nginx mariadb-server
fi

service mariadb start
for db in inventory inventory_hq; do
    mariadb -u root -e "DROP DATABASE IF EXISTS $db; CREATE DATABASE $db CHARACTER SET utf8mb4;"
    mariadb -u root "$db" < src/schema.sql
    mariadb -u root "$db" < stubs/sample-data.sql
done
mariadb -u root -e "CREATE USER IF NOT EXISTS 'inventory'@'localhost' IDENTIFIED BY 'inventory';
    GRANT ALL ON inventory.* TO 'inventory'@'localhost'; GRANT ALL ON inventory_hq.* TO 'inventory'@'localhost';"

dotnet build src/App.vbproj -nologo -v q

run=$(mktemp -d)
cat > "$run/nginx.conf" <<CONF
pid $run/nginx.pid;
error_log $run/nginx-error.log;
events {}
http {
    access_log off;
    server {
        listen 127.0.0.1:8080;
        root $root/src;
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_param PATH_INFO "";
            fastcgi_pass 127.0.0.1:9000;
        }
    }
}
CONF
fastcgi-mono-server4 /applications=/:"$root/src" /socket=tcp:127.0.0.1:9000 > "$run/fastcgi.log" 2>&1 &
fastcgi=$!
nginx -c "$run/nginx.conf" -g 'daemon off;' &
web=$!
stop() { kill "$web" "$fastcgi" 2>/dev/null || true; wait 2>/dev/null || true; service mariadb stop; }
trap stop EXIT
trap exit INT TERM
for _ in $(seq 30); do (echo > /dev/tcp/127.0.0.1/8080) 2>/dev/null && break; sleep 1; done

if [ "${1:-}" = test ]; then
    dotnet test tests/Tests.vbproj -nologo
else
    echo "Serving http://127.0.0.1:8080/AddMultiMaterials.aspx"
    wait
fi
