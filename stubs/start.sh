#!/usr/bin/env bash
# Stand-in host for IIS: builds the site, makes its SQLite data file from src/App_Data/schema.sql
# where there is none, and serves src at http://127.0.0.1:PORT/UI.ActReports.Web/ through nginx and
# mono's FastCGI server, in the foreground until it is stopped (Ctrl-C or SIGTERM).
#   stubs/start.sh [port (8080)] [data folder (src/App_Data)]
set -euo pipefail
here=$(cd "$(dirname "$0")" && pwd)
site=$(cd "$here/../src" && pwd)
port=${1:-8080}
data=$(mkdir -p "${2:-$site/App_Data}" && cd "${2:-$site/App_Data}" && pwd)
dotnet build "$site/UIActReportsWeb.vbproj" -nologo -v q -clp:ErrorsOnly
[ -f "$data/act.db" ] || sqlite3 "$data/act.db" < "$site/App_Data/schema.sql"
run=$(mktemp -d) && chmod 755 "$run"
sed -e "s|@PORT@|$port|g" -e "s|@SITE@|$site|g" -e "s|@RUN@|$run|g" "$here/nginx.conf" > "$run/nginx.conf"
stop() { kill "$(cat "$run/nginx.pid" 2>/dev/null)" 2>/dev/null; kill "$mono" 2>/dev/null; wait; rm -rf "$run"; }
# The SQL Server stand-in finds the data file in this folder (|DataDirectory| of SqlDbConnStr).
ACT_DATA_DIRECTORY=$data fastcgi-mono-server4 /applications=/UI.ActReports.Web:"$site" /socket=unix /filename="$run/fcgi.sock" &
mono=$!
trap stop EXIT
trap 'exit 0' INT TERM
for _ in $(seq 100); do [ -S "$run/fcgi.sock" ] && break; sleep 0.2; done
chmod 666 "$run/fcgi.sock"   # nginx's workers may run as another user
nginx -c "$run/nginx.conf"
echo "serving http://127.0.0.1:$port/UI.ActReports.Web/"
wait "$mono"
