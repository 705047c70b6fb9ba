#!/usr/bin/env bash
# IP Diagnosis: installs what is missing, starts PostgreSQL (schema and seed into an empty database), builds,
# serves the site through fastcgi-mono-server4 behind nginx on 127.0.0.1, and runs the tests.
#   ./run.sh start   serve the site and print the page's address
#   ./run.sh test    the same on a freshly seeded database, then the tests
#   ./run.sh stop    end the site's processes
# Settings: PORT (nginx, default 8080), FCGI_PORT (default 9000).
set -euo pipefail
cd "$(dirname "$0")"
ROOT=$PWD
RUN=$ROOT/.run
PORT=${PORT:-8080}
FCGI_PORT=${FCGI_PORT:-9000}
PACKAGES="curl postgresql mono-devel mono-fastcgi-server4 nginx-light binutils-mingw-w64-x86-64 libjs-jquery libjs-jquery-ui"
export PGPASSWORD=emr

install() {
  local missing=""
  for p in $PACKAGES; do dpkg -s "$p" >/dev/null 2>&1 || missing="$missing $p"; done
  if [ -n "$missing" ]; then
    apt-get update -q
    DEBIAN_FRONTEND=noninteractive apt-get install -y -q $missing
  fi
}

database() { # $1 = fresh: drop and seed again
  local ver
  ver=$(ls /etc/postgresql 2>/dev/null | sort -n | tail -n 1)
  [ -n "$ver" ] || { pg_createcluster 15 main; ver=15; }
  pg_ctlcluster "$ver" main start 2>/dev/null || true
  until pg_isready -q -h 127.0.0.1; do sleep 1; done
  local sql="su postgres -c"
  $sql "psql -tAc \"SELECT 1 FROM pg_roles WHERE rolname = 'emr'\"" | grep -q 1 ||
    $sql "psql -qc \"CREATE ROLE emr LOGIN PASSWORD 'emr'\""
  [ "${1:-}" = fresh ] && $sql "dropdb --if-exists --force emr"
  $sql "psql -tAc \"SELECT 1 FROM pg_database WHERE datname = 'emr'\"" | grep -q 1 || $sql "createdb -O emr emr"
  if ! psql -h 127.0.0.1 -U emr -d emr -tAc "SELECT to_regclass('doctors')" | grep -q doctors; then
    psql -q -h 127.0.0.1 -U emr -d emr -v ON_ERROR_STOP=1 -f db/schema.sql -f db/seed.sql
  fi
}

build() {
  dotnet build -nologo -v q src/App.vbproj
  dotnet build -nologo -v q stubs/Stubs.vbproj
}

stop() {
  [ -f "$RUN/nginx.pid" ] && kill "$(cat "$RUN/nginx.pid")" 2>/dev/null || true
  pkill -f "fastcgi-mono-server4.exe.*$ROOT/src/" 2>/dev/null || true
  rm -f "$RUN/nginx.pid"
  sleep 1
}

serve() {
  stop
  mkdir -p "$RUN"
  sed -e "s#@PORT@#$PORT#; s#@FCGI@#$FCGI_PORT#; s#@ROOT@#$ROOT/src#; s#@RUN@#$RUN#g" conf/nginx.conf > "$RUN/nginx.conf"
  nohup fastcgi-mono-server4 /applications=/:"$ROOT/src/" /socket=tcp:127.0.0.1:"$FCGI_PORT" > "$RUN/fastcgi.log" 2>&1 &
  nginx -c "$RUN/nginx.conf"
  for _ in $(seq 60); do
    curl -s -o /dev/null "http://127.0.0.1:$PORT/Login.aspx" && break
    sleep 1
  done
  echo "Sign in and open the page: http://127.0.0.1:$PORT/Login.aspx?UserCode=ADMIN&UserName=Admin&HoCode=H01&ReturnUrl=%2FEMR%2FIPDiagnosis.aspx%3FPt_No%3DPT1001%26IpNo%3DIP2001%26DoCode%3DD001%26Admitdate%3D01%2F12%2F2026%26CvSlno%3D1%26TrSlno%3D1%26Cmodule%3DEMR"
}

case "${1:-}" in
  start) install; database; build; serve ;;
  test)
    install; database fresh; build; serve
    dotnet build -nologo -v q tests/Tests.vbproj
    runner=$(find "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3" -path '*/net48/xunit.console.exe' | head -n 1)
    set +e
    SITE_URL="http://127.0.0.1:$PORT" mono "$runner" tests/bin/Tests.dll -parallel none -appdomains required | tee "$RUN/tests.log"
    status=${PIPESTATUS[0]}
    sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/\1 \2 \3 \4/p' "$RUN/tests.log" |
      awk '{print "tests: " ($1 - $2 - $3 - $4) " passed, " ($2 + $3) " failed, " $4 " skipped"}'
    exit "$status" ;;
  stop) stop ;;
  *) echo "usage: $0 start|test|stop"; exit 2 ;;
esac
