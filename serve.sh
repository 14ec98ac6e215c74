# Builds the service and runs it with the SQL Server stand-in, fastcgi-mono-server4 and nginx, all on 127.0.0.1.
# Sourced by start.sh and test.sh, which set $run: the folder for the databases, the logs and the service's log.
root=$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)
setting() { sed -n "s/.*key=\"$1\" value=\"\([^\"]*\)\".*/\1/p" "$root/src/web.config"; }
database=$(setting Administratie)
sql_port=$(setting SQLServer | sed 's/.*,//')
http_port=${HTTP_PORT:-8090}
fastcgi_port=${FASTCGI_PORT:-9090}
url="http://127.0.0.1:$http_port/Service1.asmx"
pids=()

build() {
  dotnet build "$root/src/WebService1.vbproj" -nologo -v q &&
    dotnet build "$root/stubs/SqlServer/SqlServer.vbproj" -nologo -v q -o "$root/stubs/SqlServer/bin"
}

stop_all() {
  for pid in "${pids[@]}"; do kill "$pid" 2>/dev/null; done
  for pid in "${pids[@]}"; do wait "$pid" 2>/dev/null; done
  pids=()
}

start_all() {
  mkdir -p "$run/data" "$run/nginx"
  [ -f "$run/data/$database.db" ] || sqlite3 "$run/data/$database.db" < "$root/stubs/SqlServer/schema.sql"
  mono "$root/stubs/SqlServer/bin/SqlServer.exe" "$sql_port" "$run/data" > "$run/sqlserver.log" 2>&1 &
  pids+=($!)
  # The service's relative LogBestandsnaam lands in $run.
  (cd "$run" && exec fastcgi-mono-server4 /applications=/:"$root/src" /socket=tcp:127.0.0.1:$fastcgi_port) > "$run/fastcgi.log" 2>&1 &
  pids+=($!)
  cat > "$run/nginx/nginx.conf" <<CONF
daemon off;
user $(id -un) $(id -gn);
pid $run/nginx/nginx.pid;
error_log $run/nginx/error.log;
events {}
http {
  access_log off;
  client_body_temp_path $run/nginx;
  fastcgi_temp_path $run/nginx;
  server {
    listen 127.0.0.1:$http_port;
    root $root/src;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_pass 127.0.0.1:$fastcgi_port;
    }
  }
}
CONF
  nginx -p "$run/nginx" -c "$run/nginx/nginx.conf" &
  pids+=($!)
  for _ in $(seq 120); do
    curl -sf -o /dev/null "$url" && return 0
    sleep 1
  done
  echo "The service did not answer at $url." >&2
  tail -n 20 "$run"/*.log "$run/nginx/error.log" >&2
  return 1
}
