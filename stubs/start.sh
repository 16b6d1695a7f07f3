#!/usr/bin/env bash
# Starts PostgreSQL, creates the database afresh from src/Baza.sql and stubs/Primer.sql, and starts
# the SQL Server stand-in (stubs/TdsServer) on 127.0.0.1:1433 in the background.
set -e
cd "$(dirname "$0")/.."
BAZA=dortenex
PORT=1433
read -r PGVER PGCLUSTER PGPORT PGSTATUS _ <<<"$(pg_lsclusters -h | head -1)"
if [ "$PGSTATUS" != online ]; then
  # a server that was stopped without shutting down (a saved machine image) leaves a socket lock that stops
  # a new start; pg_ctlcluster clears its stale pid file itself
  rm -f /var/run/postgresql/.s.PGSQL.$PGPORT.lock
  pg_ctlcluster $PGVER $PGCLUSTER start
fi
pkill -f TdsServer.dll || true
runuser -u postgres -- psql -q -c "CREATE ROLE \"$(whoami)\" SUPERUSER LOGIN" 2>/dev/null || true
dropdb --if-exists $BAZA -h /var/run/postgresql
createdb $BAZA -h /var/run/postgresql
psql -q -v ON_ERROR_STOP=1 -h /var/run/postgresql -d $BAZA -c "ALTER DATABASE $BAZA SET DateStyle = 'ISO, MDY'" -f src/Baza.sql -f stubs/Primer.sql
dotnet build -v q stubs/TdsServer >/dev/null
nohup dotnet stubs/TdsServer/bin/Debug/net10.0/TdsServer.dll $PORT "Host=/var/run/postgresql" >stubs/TdsServer/bin/tdsserver.log 2>&1 &
for i in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/$PORT) 2>/dev/null && exit 0; sleep 0.2; done
echo "the TDS stand-in did not start" >&2; exit 1
