#!/usr/bin/env bash
# Starts JK_WWW_Rezerwacje on this machine with all it needs: PostgreSQL (the ERP's databases), the
# SQL Server stand-in, the SMTP server, fastcgi-mono-server4 behind nginx. "bash start.sh stop" ends them.
set -euo pipefail
top=$(cd "$(dirname "$0")" && pwd)
run=/tmp/JK_WWW_Rezerwacje          # Web.config's LOG_Path and Sciezka_Optima point in here
pg_bin=/usr/lib/postgresql/15/bin
pg_port=54320 tds_port=14330 smtp_port=2525 fcgi_port=9000 web_port=8080
as_pg() { if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi; }
psql_db() { as_pg psql -h 127.0.0.1 -p $pg_port -U postgres -v ON_ERROR_STOP=1 -q -d "$@"; }

stop() {
  for name in nginx fastcgi smtp sqlserver; do
    if [ -f "$run/$name.pid" ]; then kill "$(cat "$run/$name.pid")" 2>/dev/null || true; rm -f "$run/$name.pid"; fi
  done
  if [ -f "$run/pgdata/postmaster.pid" ]; then as_pg "$pg_bin/pg_ctl" -D "$run/pgdata" -m fast -w stop >/dev/null || true; fi
}
if [ "${1:-}" = stop ]; then stop; echo "stopped"; exit 0; fi

wait_port() { for _ in $(seq 1 120); do (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null && return 0; sleep 0.5; done; echo "port $1 did not open"; exit 1; }
mkdir -p "$top/src/Zdjecia" "$run/Log" "$run/Optima" "$run/mail/tmp" "$run/mail/new" "$run/mail/cur" "$run/logs" "$run/nginx"
chmod 755 "$run"

# Build the web application (src/bin) and the SQL Server stand-in.
dotnet build "$top/src/JKWWWRezerwacje.vbproj" -nologo -v q -clp:NoSummary
dotnet build "$top/stubs/SqlServer/SqlServer.vbproj" -nologo -v q -clp:NoSummary -o "$run/sqlserver"

# PostgreSQL with its own data folder, on loopback; the three catalogs the program names.
if [ ! -f "$run/pgdata/PG_VERSION" ]; then
  mkdir -p "$run/pgdata"; chown postgres "$run/pgdata" 2>/dev/null || true
  as_pg "$pg_bin/initdb" -D "$run/pgdata" -U postgres --auth=trust -E UTF8 --locale=C.UTF-8 >/dev/null
fi
if ! as_pg "$pg_bin/pg_ctl" -D "$run/pgdata" status >/dev/null 2>&1; then
  as_pg "$pg_bin/pg_ctl" -D "$run/pgdata" -l "$run/pgdata/postgresql.log" -w \
    -o "-h 127.0.0.1 -p $pg_port -k $run/pgdata" start >/dev/null
fi
for db in CDN_WSDL CDN_KNF_WWW JK_WWW_Rezerwacje; do
  if ! psql_db postgres -tAc "select 1 from pg_database where datname='$db'" | grep -q 1; then
    psql_db postgres -c "create database \"$db\""
    psql_db "$db" -c "create extension if not exists citext; create schema if not exists dbo; alter database \"$db\" set search_path = dbo, public"
    case $db in
      CDN_WSDL) psql_db "$db" -f "$top/stubs/sql/cdn_firma.sql" -f "$top/stubs/sql/cdn_firma_dane.sql" ;;
      CDN_KNF_WWW) psql_db "$db" -f "$top/stubs/sql/cdn_knf.sql" ;;
    esac
  fi
done

# The SQL Server stand-in, the SMTP server (mails land in $run/mail).
if [ ! -f "$run/sqlserver.pid" ] || ! kill -0 "$(cat "$run/sqlserver.pid")" 2>/dev/null; then
  nohup dotnet "$run/sqlserver/SqlServer.dll" --port $tds_port --pg-host 127.0.0.1 --pg-port $pg_port --pg-user postgres \
    >"$run/logs/sqlserver.log" 2>&1 & echo $! >"$run/sqlserver.pid"
fi
if [ ! -f "$run/smtp.pid" ] || ! kill -0 "$(cat "$run/smtp.pid")" 2>/dev/null; then
  nohup /usr/bin/python3 -m aiosmtpd -n -l 127.0.0.1:$smtp_port -c aiosmtpd.handlers.Mailbox "$run/mail" \
    >"$run/logs/smtp.log" 2>&1 & echo $! >"$run/smtp.pid"
fi
wait_port $tds_port; wait_port $smtp_port

# What the ERP's API reads on this machine: the company database's name (registry, as the
# program's login to the ERP reads it) and the SQL server it works on (its own settings file).
reg="$HOME/.mono/registry/CurrentUser/garlato/jkwwwrezerwacje"
mkdir -p "$reg"
if ! grep -qs 'name="Serwer_Baza_Akronim"' "$reg/values.xml"; then
  [ -f "$reg/values.xml" ] || printf '<values>\n</values>\n' >"$reg/values.xml"
  sed -i 's#</values>#<value name="Serwer_Baza_Akronim"\ntype="string">CDN_WSDL</value>\n</values>#' "$reg/values.xml"
fi
printf 'Serwer=127.0.0.1,%s\n' $tds_port >"$run/Optima/Optima.ini"

# The web server: fastcgi-mono-server4 behind nginx; vbnc (stubs/) compiles the VB pages.
if [ ! -f "$run/fastcgi.pid" ] || ! kill -0 "$(cat "$run/fastcgi.pid")" 2>/dev/null; then
  PATH="$top/stubs:$PATH" MONO_IOMAP=all nohup fastcgi-mono-server4 /applications=/:"$top/src" \
    /socket=tcp:127.0.0.1:$fcgi_port /logfile="$run/logs/fastcgi.log" /loglevels=Standard \
    >"$run/logs/fastcgi.out" 2>&1 & echo $! >"$run/fastcgi.pid"
fi
cat >"$run/nginx/nginx.conf" <<EOF
daemon on; worker_processes 1; pid $run/nginx.pid; error_log $run/logs/nginx-error.log;
events { worker_connections 64; }
http {
  access_log off; client_max_body_size 20m;
  client_body_temp_path $run/nginx/body; fastcgi_temp_path $run/nginx/fastcgi;
  proxy_temp_path $run/nginx/proxy; uwsgi_temp_path $run/nginx/uwsgi; scgi_temp_path $run/nginx/scgi;
  server {
    listen 127.0.0.1:$web_port; root $top/src;
    location = / { return 302 /Logowanie.aspx; }
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_read_timeout 300;
      fastcgi_pass 127.0.0.1:$fcgi_port;
    }
  }
}
EOF
[ -f "$run/nginx.pid" ] && kill -0 "$(cat "$run/nginx.pid")" 2>/dev/null || nginx -c "$run/nginx/nginx.conf"
wait_port $fcgi_port; wait_port $web_port

# The first visit creates the program's own tables; then what a first login needs: the settings
# and one operator per type (passwords in README.md, stored encoded the way the program stores them).
curl -s -o /dev/null --max-time 600 "http://127.0.0.1:$web_port/Logowanie.aspx"
psql_db JK_WWW_Rezerwacje -v haslo_kierownik='Z]tfA$A*' -v haslo_handlowiec='WU}XA$A*' \
  -v haslo_klient='Z`xY}hA$A*' -v haslo_zablokowany='Q`~_A$A*' -f "$top/stubs/sql/www_seed.sql"

echo "JK_WWW_Rezerwacje: http://127.0.0.1:$web_port/Logowanie.aspx"
