#!/bin/bash
# Starts the program here: PostgreSQL (the data stand-in's server), a local mail sink, fastcgi-mono-server4 with
# 004_WebSuite at / and 002_WebSuiteAdmin at /Admin, and nginx in front on 127.0.0.1. `./start.sh stop` stops them.
# Each session holds its own connection, as with SQL Server: PostgreSQL gets room for many.
# Settings: WEBSUITE_PORT (web, 8080), WEBSUITE_PGPORT (PostgreSQL, 5439), WEBSUITE_PGUSER (its login role, sa),
# WEBSUITE_SMTPPORT (the mail sink, 2525).
set -e
top=$(cd "$(dirname "$0")" && pwd)
run=$top/run/${WEBSUITE_PORT:-8080}
export WEBSUITE_PORT=${WEBSUITE_PORT:-8080} WEBSUITE_PGPORT=${WEBSUITE_PGPORT:-5439} WEBSUITE_PGUSER=${WEBSUITE_PGUSER:-sa} WEBSUITE_SMTPPORT=${WEBSUITE_SMTPPORT:-2525}
export MONO_IOMAP=all PATH=$top/stubs:$PATH
pgbin=$(ls -d /usr/lib/postgresql/*/bin | tail -n 1)
# the PostgreSQL cluster lives in the postgres user's home, which it can reach wherever the checkout is
pgdata=/var/lib/postgresql/websuite-$WEBSUITE_PORT
stop() {
  [ -f "$run/nginx.pid" ] && kill "$(cat "$run/nginx.pid")" 2>/dev/null || true
  for p in fastcgi smtp; do
    if [ -f "$run/$p.pid" ]; then
      pid=$(cat "$run/$p.pid"); kill "$pid" 2>/dev/null || true
      for i in $(seq 50); do kill -0 "$pid" 2>/dev/null || break; sleep 0.2; done
      rm -f "$run/$p.pid"
    fi
  done
  [ -d "$pgdata" ] && runuser -u postgres -- "$pgbin/pg_ctl" -D "$pgdata" -m fast stop >/dev/null 2>&1 || true
}
if [ "$1" = stop ]; then stop; echo stopped; exit 0; fi
stop
# Mono watches each application folder: give it room for more than a few servers
[ "$(cat /proc/sys/fs/inotify/max_user_instances)" -ge 1024 ] || sysctl -qw fs.inotify.max_user_instances=1024 || true
mkdir -p "$run" "$top/004_WebSuite/src/Reports" "$top/004_WebSuite/src/Invoices"
# jQuery 1.8.3, which the pages' script uses: the npm registry's jquery@1.8.3 (its browser build, tmp/jquery.js), fetched once into run/
if [ ! -f "$top/004_WebSuite/src/Shared/jquery-1.8.3.js" ]; then
  mkdir -p "$top/run/npm" && (cd "$top/run/npm" && npm pack --silent jquery@1.8.3 >/dev/null && tar -xzf jquery-1.8.3.tgz)
  cp "$top/run/npm/package/tmp/jquery.js" "$top/004_WebSuite/src/Shared/jquery-1.8.3.js"
fi
if [ ! -d "$pgdata" ]; then
  install -d -o postgres "$pgdata"
  runuser -u postgres -- "$pgbin/initdb" -D "$pgdata" -U "$WEBSUITE_PGUSER" --auth=trust >"$run/initdb.log"
fi
runuser -u postgres -- "$pgbin/pg_ctl" -D "$pgdata" -l "$pgdata/server.log" -w \
  -o "-p $WEBSUITE_PGPORT -k /tmp -c listen_addresses=127.0.0.1 -c max_connections=1000" start >/dev/null
setsid /usr/bin/python3 -m aiosmtpd -n -l 127.0.0.1:$WEBSUITE_SMTPPORT >"$run/smtp.log" 2>&1 & echo $! >"$run/smtp.pid"
fcgi=$((WEBSUITE_PORT + 1000))
setsid fastcgi-mono-server4 /applications=/:"$top/004_WebSuite/src",/Admin:"$top/002_WebSuiteAdmin/src",/BQOWS:"$top/003_BQOWSWebService/src" \
  /socket=tcp:127.0.0.1:$fcgi </dev/null >"$run/fastcgi.log" 2>&1 & echo $! >"$run/fastcgi.pid"
cat >"$run/nginx.conf" <<CONF
pid $run/nginx.pid; error_log $run/nginx.err;
events {}
http { access_log off; client_max_body_size 50m;
  server { listen 127.0.0.1:$WEBSUITE_PORT; root $top/004_WebSuite/src;
    location / { include /etc/nginx/fastcgi_params; fastcgi_param PATH_INFO ""; fastcgi_read_timeout 600;
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name; fastcgi_pass 127.0.0.1:$fcgi; } } }
CONF
nginx -c "$run/nginx.conf"
for i in $(seq 90); do case $(curl -s -o /dev/null -w "%{http_code}" "http://127.0.0.1:$WEBSUITE_PORT/") in 000|502) sleep 1;; *) break;; esac; done
echo "WebSuite: http://127.0.0.1:$WEBSUITE_PORT/Default.aspx"
