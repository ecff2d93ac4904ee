#!/usr/bin/env bash
# Starts what the program and its tests need (sourced by start.sh and test.sh): PostgreSQL with
# the clinic databases, the SQL Server stand-in (stubs/SqlServer) and the CUPS PDF printer.
set -e
cd "$(dirname "${BASH_SOURCE[0]}")"
export MONO_IOMAP=all FONTCONFIG_FILE="$PWD/fonts.conf"
# A server that does not answer on its socket (a machine started from a saved image keeps the pid file,
# socket and lock of a server whose pid or socket may now be another's) is stopped and its files removed.
pgdata=/var/lib/postgresql/15/main
pg_up() { for i in $(seq $1); do pg_isready -q && return; sleep 0.5; done; return 1; }
if ! pg_up 10; then
  pkill -QUIT -x postgres && sleep 2; pkill -KILL -x postgres || true
  rm -f $pgdata/postmaster.pid /var/run/postgresql/.s.PGSQL.*
  pg_ctlcluster 15 main start || true
  pg_up 60 || { pg_lsclusters; ps -eo pid,user,args | grep [p]ostgres; ls -la /var/run/postgresql
    tail -20 /var/log/postgresql/postgresql-15-main.log; exit 1; }
fi
as_postgres() { su postgres -c "psql -tAc \"$1\""; }
as_postgres "select 1 from pg_roles where rolname = 'clinic'" | grep -q 1 ||
  as_postgres "create role clinic login password 'clinic' createdb"
for db in clinic clinic_test; do
  as_postgres "select 1 from pg_database where datname = '$db'" | grep -q 1 || su postgres -c "createdb -O clinic $db"
done
load_db() { PGPASSWORD=clinic psql -q -v ON_ERROR_STOP=1 -h 127.0.0.1 -U clinic -d "$1" -f db/schema.sql -f db/sample.sql >/dev/null; }

pgrep -x cupsd >/dev/null || cupsd
lpstat -p PDF >/dev/null 2>&1 || { lpadmin -p PDF -v cups-pdf:/ -m lsb/usr/cups-pdf/CUPS-PDF_opt.ppd -E; lpadmin -d PDF; }

if ! (exec 3<>/dev/tcp/127.0.0.1/14330) 2>/dev/null; then
  dotnet build -nologo -v q stubs/SqlServer/SqlServer.vbproj >/dev/null
  rm -f /tmp/sqlserver-standin.log
  nohup dotnet stubs/SqlServer/bin/Debug/net10.0/SqlServer.dll > /tmp/sqlserver-standin.log 2>&1 &
  for i in $(seq 60); do grep -q listening /tmp/sqlserver-standin.log && break; sleep 0.5; done
fi
