#!/usr/bin/env bash
# Builds, serves and tests the two sites.
#   bash run.sh build    builds every part
#   bash run.sh rich     serves the rich site (004) at http://127.0.0.1:8084/Default.aspx
#   bash run.sh mobile   serves the mobile site (001) at http://127.0.0.1:8081/MobileOrderForm.aspx
#   bash run.sh test     builds, serves both sites on a fresh database, runs the tests
# The sites and the SQL Server stand-in run in the foreground and stop with this script.
set -euo pipefail
export PATH="$PATH:/usr/sbin"
cd "$(dirname "$0")"
top=$PWD
run=$top/.run
pids=()
trap 'kill "${pids[@]}" 2>/dev/null || true; wait 2>/dev/null || true' EXIT

install() {
  command -v mono >/dev/null && command -v fastcgi-mono-server4 >/dev/null && command -v nginx >/dev/null && return
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-devel mono-fastcgi-server4 nginx >/dev/null
}

build() {
  install
  dotnet build -nologo -v q -clp:ErrorsOnly ASPNETKIT.slnx
}

listening() { (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null; }

await() {
  for _ in $(seq 300); do listening "$1" && return; sleep 0.2; done
  echo "nothing listens on port $1" >&2; exit 1
}

# The SQL Server stand-in (stubs/SqlServer) on port 1433, unless one runs already.
database() {
  listening 1433 && return
  mkdir -p "$run"
  dotnet stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll "$1" 003_ASPNETKIT/src/ASPNETKIT.sql &
  pids+=($!)
  await 1433
}

# fastcgi-mono-server4 serves the site folder; nginx passes it the requests on the given port.
site() {
  local name=$1 dir=$top/$2 port=$3 conf=$run/$1
  mkdir -p "$conf/tmp"
  cat > "$conf/nginx.conf" <<CONF
daemon off;
pid $conf/nginx.pid;
error_log $conf/error.log;
events {}
http {
  access_log off;
  client_body_temp_path $conf/tmp/body;
  fastcgi_temp_path $conf/tmp/fastcgi;
  proxy_temp_path $conf/tmp/proxy;
  uwsgi_temp_path $conf/tmp/uwsgi;
  scgi_temp_path $conf/tmp/scgi;
  server {
    listen 127.0.0.1:$port;
    charset utf-8;
    root $dir;
    location / {
      include /etc/nginx/fastcgi_params;
      fastcgi_param PATH_INFO "";
      fastcgi_param SCRIPT_FILENAME \$document_root\$fastcgi_script_name;
      fastcgi_pass 127.0.0.1:$((port + 1000));
    }
  }
}
CONF
  fastcgi-mono-server4 /applications=/:"$dir" /socket=tcp:127.0.0.1:$((port + 1000)) >"$conf/fastcgi.log" 2>&1 &
  pids+=($!)
  nginx -c "$conf/nginx.conf" &
  pids+=($!)
  await "$port"
}

case "${1:-}" in
  build) build ;;
  rich | mobile)
    build
    database "$run/ASPNETKIT.db"
    if [ "$1" = rich ]; then site rich 004_ASPNETKIT/src 8084; url=http://127.0.0.1:8084/Default.aspx
    else site mobile 001_ASPNETKIT/src 8081; url=http://127.0.0.1:8081/MobileOrderForm.aspx; fi
    echo "serving $url (Ctrl-C stops)"
    wait ;;
  test)
    build
    if listening 1433; then echo "port 1433 is in use: the tests need a fresh database" >&2; exit 1; fi
    rm -f "$run/test.db"
    database "$run/test.db"
    site rich 004_ASPNETKIT/src 8084
    site mobile 001_ASPNETKIT/src 8081
    dotnet test --no-build tests/Tests.vbproj ;;
  *) sed -n '2,7p' "$0"; exit 2 ;;
esac
