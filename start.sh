#!/bin/bash
# Starts the site on 127.0.0.1: PostgreSQL, the SQL Server stand-in, mono-fastcgi-server4 and nginx.
# Installs what is missing, builds, stops what a previous run left, starts all in the background and returns.
set -e
cd "$(dirname "$0")"
REPO=$(pwd)
RUN=$REPO/.run
. ./settings.env
TDS_PORT=$(grep -o 'Data Source=[^;"]*' src/web.config | sed 's/.*,//')
export DEBIAN_FRONTEND=noninteractive DOTNET_CLI_TELEMETRY_OPTOUT=1 DOTNET_NOLOGO=1 MONO_IOMAP=all LANG=${LANG:-C.UTF-8}
mkdir -p "$RUN/nginx-tmp"

# 1. packages
PKGS="mono-runtime mono-mcs libmono-system-web4.0-cil libmono-system-data4.0-cil libmono-i18n4.0-all mono-fastcgi-server4 nginx postgresql curl"
MISSING=""
for p in $PKGS; do
    dpkg-query -W -f='${Status}' "$p" 2>/dev/null | grep -q "ok installed" || MISSING="$MISSING $p"
done
if [ -n "$MISSING" ]; then
    echo "installing:$MISSING"
    apt-get update -qq
    apt-get install -y -qq $MISSING > "$RUN/apt.log" 2>&1 || { tail -20 "$RUN/apt.log"; exit 1; }
fi
command -v dotnet > /dev/null || { echo "dotnet SDK not found" >&2; exit 1; }
# Mono's VB runtime is no Debian package; this machine kind has it in Mono's GAC
[ -f /usr/lib/mono/4.5/Microsoft.VisualBasic.dll ] || { echo "Mono's Microsoft.VisualBasic.dll (VB runtime) not found in /usr/lib/mono/4.5" >&2; exit 1; }

# 2. build (the site's project references stubs/Stubs and stubs/VbCodeProvider, so all land in src/bin)
build() { dotnet build "$1" -nologo -v q > "$RUN/build.log" 2>&1 || { grep -E "error|Error" "$RUN/build.log" | sort -u | head -40; echo "build of $1 failed (see .run/build.log)" >&2; exit 1; }; }
build src/UIBeltaLorWeb.vbproj
build stubs/SqlServerStandIn/SqlServerStandIn.vbproj
STANDIN=$(ls stubs/SqlServerStandIn/bin/Debug/net*/SqlServerStandIn.dll | head -1)

# 3. stop what a previous run left
stop() {
    [ -f "$RUN/$1.pid" ] || return 0
    local pid=$(cat "$RUN/$1.pid")
    kill "$pid" 2> /dev/null || true
    for i in $(seq 1 50); do kill -0 "$pid" 2> /dev/null || break; sleep 0.2; done
    kill -9 "$pid" 2> /dev/null || true
    rm -f "$RUN/$1.pid"
}
stop nginx
stop fcgi
stop standin
PGBIN=$(ls -d /usr/lib/postgresql/*/bin | sort -V | tail -1)
pg() { runuser -u postgres -- "$@"; }
[ -f "$RUN/pg/postmaster.pid" ] && pg "$PGBIN/pg_ctl" -D "$RUN/pg" -m fast -w stop > /dev/null 2>&1 || true
sleep 1

# 4. PostgreSQL (as OS user postgres, data in .run/pg)
d=$REPO
while [ "$d" != "/" ]; do pg test -x "$d" || chmod o+x "$d"; d=$(dirname "$d"); done
mkdir -p "$RUN/pgsock"
touch "$RUN/pg.log"
chown postgres "$RUN/pgsock" "$RUN/pg.log"
if [ ! -f "$RUN/pg/PG_VERSION" ]; then
    mkdir -p "$RUN/pg"
    chown postgres "$RUN/pg"
    chmod 700 "$RUN/pg"
    pg "$PGBIN/initdb" -D "$RUN/pg" -A trust -U postgres -E UTF8 --locale=C.UTF-8 > "$RUN/initdb.log" 2>&1 || { tail "$RUN/initdb.log"; exit 1; }
fi
pg "$PGBIN/pg_ctl" -D "$RUN/pg" -l "$RUN/pg.log" -o "-h 127.0.0.1 -p $PG_PORT -k $RUN/pgsock" -w start > /dev/null || { tail "$RUN/pg.log"; exit 1; }

# 5. SQL Server stand-in (TDS on 127.0.0.1:$TDS_PORT -> PostgreSQL); --init makes the database and loads db/schema.sql
export TDS_PORT PG_CONN="Host=127.0.0.1;Port=$PG_PORT;Username=postgres;Database=beltalor" SCHEMA_FILE=db/schema.sql
dotnet "$STANDIN" --init db/schema.sql > "$RUN/standin-init.log" 2>&1 || { tail -20 "$RUN/standin-init.log"; exit 1; }
setsid nohup dotnet "$STANDIN" > "$RUN/standin.log" 2>&1 < /dev/null &
echo $! > "$RUN/standin.pid"

# 6. mono-fastcgi-server4 serving src/, nginx in front of it
setsid nohup fastcgi-mono-server4 /applications=/:"$REPO/src/" /socket=tcp:127.0.0.1:$FCGI_PORT \
    /logfile="$RUN/fcgi.log" /loglevels=Standard > "$RUN/fcgi.out" 2>&1 < /dev/null &
echo $! > "$RUN/fcgi.pid"
sed -e "s|@RUN@|$RUN|g; s|@WEB_PORT@|$WEB_PORT|g; s|@FCGI_PORT@|$FCGI_PORT|g; s|@SRC@|$REPO/src|g; s|@DEPLOY@|$REPO/deploy|g" \
    deploy/nginx.conf.template > "$RUN/nginx.conf"
nginx -c "$RUN/nginx.conf" -p "$RUN/" 2> "$RUN/nginx-start.log" || { cat "$RUN/nginx-start.log"; exit 1; }

# 7. wait for the first page (the first compile takes a while)
URL=http://127.0.0.1:$WEB_PORT
for i in $(seq 1 120); do
    code=$(curl -s -o /dev/null -w '%{http_code}' --max-time 60 "$URL/Hot_News.aspx" || true)
    [ "$code" = "200" ] && break
    sleep 1
done
if [ "$code" != "200" ]; then
    echo "site did not answer $URL/Hot_News.aspx with 200 (last: $code); logs in .run/" >&2
    tail -5 "$RUN"/fcgi.out "$RUN"/standin*.log >&2
    exit 1
fi
echo "site running at $URL/ (SQL Server stand-in 127.0.0.1:$TDS_PORT, PostgreSQL 127.0.0.1:$PG_PORT)"
