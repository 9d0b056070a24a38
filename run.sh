#!/bin/bash
# ./run.sh        builds, starts MariaDB, mono-fastcgi-server4 and nginx on 127.0.0.1, prints the URL
# ./run.sh test   the same, then runs the tests and stops what it started
# ./run.sh stop   stops what ./run.sh started
set -e
cd "$(dirname "$0")"
R=$PWD/.run
stop() {
    for p in nginx fastcgi db; do
        [ -f $R/$p.pid ] && kill $(cat $R/$p.pid) 2>/dev/null || true
    done
    while pgrep -f "$PWD/(src|.run)" >/dev/null; do sleep 0.2; done
}
stop
[ "$1" = stop ] && exit 0

dotnet build src/App.vbproj -nologo -v q
rm -rf $R && mkdir -p $R/tmp
mariadb-install-db --datadir=$R/db --user=root --auth-root-authentication-method=normal >$R/db.log 2>&1
nohup mariadbd --datadir=$R/db --user=root --socket=$R/db.sock --pid-file=$R/db.pid \
    --bind-address=127.0.0.1 --port=3406 >>$R/db.log 2>&1 &
until mariadb -S $R/db.sock -u root -e 'CREATE DATABASE scripts' 2>/dev/null; do sleep 0.5; done
mariadb -S $R/db.sock -u root scripts <schema.sql

nohup fastcgi-mono-server4 /applications=/:$PWD/src /socket=tcp:127.0.0.1:9406 >$R/fastcgi.log 2>&1 &
echo $! >$R/fastcgi.pid
cat >$R/nginx.conf <<CONF
pid $R/nginx.pid;
error_log $R/nginx.log;
events {}
http {
    access_log off;
    client_body_temp_path $R/tmp;
    fastcgi_temp_path $R/tmp;
    server {
        listen 127.0.0.1:8406;
        root $PWD/src;
        location / {
            include /etc/nginx/fastcgi_params;
            fastcgi_param PATH_INFO "";
            fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
            fastcgi_pass 127.0.0.1:9406;
        }
    }
}
CONF
nginx -p $R -c $R/nginx.conf
URL=http://127.0.0.1:8406/add.aspx
until curl -s -o /dev/null $URL; do sleep 1; done
echo "Site: $URL"

if [ "$1" = test ]; then
    trap stop EXIT
    dotnet test tests -nologo
fi
