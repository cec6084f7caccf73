#!/usr/bin/env bash
# Builds the site and starts it on 127.0.0.1: PostgreSQL on port 5433 (database "lab" created and loaded from
# db/ when new, or anew with --reset), the FTP server for attachments on 2121 (folder .run/ftp, served again by
# nginx under /ftpfiles/), and nginx on 8085 in front of fastcgi-mono-server4 with stubs/ first on PATH.
set -euo pipefail
ROOT=$(cd "$(dirname "$0")" && pwd)
RUN="$ROOT/.run"
PGBIN=/usr/lib/postgresql/15/bin
# PostgreSQL runs as its own user, so its folder lies where that user can reach whatever the checkout's path.
PGDIR="/tmp/formatted-result-pg-$(printf %s "$ROOT" | md5sum | cut -c1-8)"
mkdir -p "$RUN/ftp/store2" "$RUN/nginx-tmp"

dotnet build "$ROOT/src/App.vbproj" -nologo -v q

# PostgreSQL
if [ ! -d "$PGDIR" ]; then
  install -d -o postgres -g postgres "$PGDIR"
  runuser -u postgres -- "$PGBIN/initdb" -D "$PGDIR/data" -A trust -U postgres >/dev/null
fi
if ! runuser -u postgres -- "$PGBIN/pg_ctl" -D "$PGDIR/data" status >/dev/null; then
  runuser -u postgres -- "$PGBIN/pg_ctl" -D "$PGDIR/data" -l "$PGDIR/log" -w \
    -o "-p 5433 -k $PGDIR -c listen_addresses=127.0.0.1" start >/dev/null
fi
PSQL="psql -h 127.0.0.1 -p 5433 -U postgres -v ON_ERROR_STOP=1 -q"
if [ "${1:-}" = "--reset" ]; then $PSQL -c "DROP DATABASE IF EXISTS lab WITH (FORCE)"; fi
if [ -z "$($PSQL -tAc "SELECT 1 FROM pg_database WHERE datname = 'lab'")" ]; then
  $PSQL -tAc "SELECT 1 FROM pg_roles WHERE rolname = 'lab'" | grep -q 1 || $PSQL -c "CREATE ROLE lab LOGIN PASSWORD 'lab'"
  $PSQL -c "CREATE DATABASE lab OWNER lab"
  PGPASSWORD=lab psql -h 127.0.0.1 -p 5433 -U lab -d lab -v ON_ERROR_STOP=1 -q -f "$ROOT/db/schema.sql" -f "$ROOT/db/data.sql"
  rm -rf "$RUN/ftp/PatientDocs" "$RUN/ftp/store2/PatientDocs"
fi

stop() { [ -f "$RUN/$1.pid" ] && kill "$(cat "$RUN/$1.pid")" 2>/dev/null || true; rm -f "$RUN/$1.pid"; }

# FTP server (Debian's pyftpdlib; the python3 first on PATH may lack it)
stop ftp
nohup /usr/bin/python3 -m pyftpdlib -i 127.0.0.1 -p 2121 -w -d "$RUN/ftp" -u labftp -P labftp >"$RUN/ftp.log" 2>&1 &
echo $! >"$RUN/ftp.pid"

# fastcgi-mono-server4 behind nginx
stop fastcgi
sleep 1
MONO_IOMAP=all PATH="$ROOT/stubs:$PATH" nohup fastcgi-mono-server4 /applications=/:"$ROOT/src" \
  /socket=tcp:127.0.0.1:9000 >"$RUN/fastcgi.log" 2>&1 &
echo $! >"$RUN/fastcgi.pid"
cat >"$RUN/nginx.conf" <<CONF
user root;
worker_processes 1;
pid $RUN/nginx.pid;
error_log $RUN/nginx-error.log;
events { worker_connections 256; }
http {
  include /etc/nginx/mime.types;
  access_log off;
  client_max_body_size 20m;
  client_body_temp_path $RUN/nginx-tmp;
  fastcgi_temp_path $RUN/nginx-tmp;
  proxy_temp_path $RUN/nginx-tmp;
  server {
    listen 127.0.0.1:8085;
    root $ROOT/src;
    location /ftpfiles/ { alias $RUN/ftp/; }
    location ~ ^/(Scripts|ckeditor)/ { }
    location / {
      fastcgi_pass 127.0.0.1:9000;
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
    }
  }
}
CONF
[ -f "$RUN/nginx.pid" ] && nginx -c "$RUN/nginx.conf" -s stop 2>/dev/null || true
sleep 1
nginx -c "$RUN/nginx.conf"

for i in $(seq 1 60); do
  curl -fs -o /dev/null http://127.0.0.1:8085/Login.aspx && break
  sleep 2
done
curl -fs -o /dev/null http://127.0.0.1:8085/Login.aspx || { echo "the site did not start: see $RUN/fastcgi.log"; exit 1; }
URL=http://127.0.0.1:8085
echo "Sign in: $URL/Login.aspx (user U01 or U02)"
for t in "R&BmcSlno=1001&bmcCnt=1&PdCode=R01&Pdsubcode=R01" "R&BmcSlno=1001&bmcCnt=2&PdCode=R02&Pdsubcode=R02" \
         "R&BmcSlno=1001&bmcCnt=3&PdCode=R03&Pdsubcode=R03" "R&BmcSlno=1002&bmcCnt=1&PdCode=R03&Pdsubcode=R03" \
         "L&BmcSlno=1002&bmcCnt=2&PdCode=L01&Pdsubcode=L01" \
         "R&BmcSlno=1002&bmcCnt=3&PdCode=R02&Pdsubcode=R02" "R&BmcSlno=1003&bmcCnt=1&PdCode=R01&Pdsubcode=R01"; do
  echo "Result entry: $URL/LabResult/ResultEntryFormatedForm.aspx?Result=$t"
done
