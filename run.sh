#!/usr/bin/env bash
# Builds the service and starts a private MariaDB for it (the stand-in for SQL Server), then:
#   bash run.sh test    runs the tests, then stops the database if it started it
#   bash run.sh start   starts the host and keeps it listening until stopped
set -euo pipefail
case "${1:-}" in
  test | start) ;;
  *) echo "usage: bash run.sh test|start" >&2; exit 2 ;;
esac
cd "$(dirname "$0")"
ROOT=$PWD
CONFIG=lannoTia/host/App.config
setting() { sed -n "s/.*key=\"$1\" value=\"\([^\"]*\)\".*/\1/p" "$CONFIG"; }
SERVER=$(setting SqlServer)
PORT=${SERVER#*,}
SQL_USER=$(setting SqlUser)
# The plain form of SqlPassword in the config (which holds it as Settings.Desencripta expects).
SQL_PASSWORD=Gcdb2026
DATA=$ROOT/var/mariadb
SOCKET=$DATA/s.sock
export MONO_IOMAP=all

sql() { mariadb --no-defaults --socket="$SOCKET" -uroot "$@"; }

STARTED=
start_db() {
  if mariadb-admin --no-defaults --socket="$SOCKET" -uroot ping >/dev/null 2>&1; then return; fi
  STARTED=1
  mkdir -p var/log var/erp
  local NEW=
  if [ ! -d "$DATA/mysql" ]; then
    NEW=1
    mkdir -p "$DATA"
    mysql_install_db --no-defaults --user=root --datadir="$DATA" --auth-root-authentication-method=normal >var/mariadb-install.log 2>&1
  fi
  mariadbd --no-defaults --user=root --datadir="$DATA" --socket="$SOCKET" --bind-address=127.0.0.1 --port="$PORT" \
    --character-set-server=utf8mb4 --old-mode=UTF8_IS_UTF8MB3,NO_NULL_COLLATION_IDS >var/mariadb.log 2>&1 &
  for _ in $(seq 60); do
    mariadb-admin --no-defaults --socket="$SOCKET" -uroot ping >/dev/null 2>&1 && break
    sleep 1
  done
  [ -n "$NEW" ] || return 0
  sql -e "CREATE USER '$SQL_USER'@'127.0.0.1' IDENTIFIED BY '$SQL_PASSWORD'"
  for DB in "$(setting SqlBaseDadosPOR)" "$(setting SqlBaseDadosESP)"; do
    sql -e "CREATE DATABASE $DB CHARACTER SET utf8mb4; GRANT ALL ON $DB.* TO '$SQL_USER'@'127.0.0.1'"
    sql "$DB" <lanmeTro/db/NextGc.sql
  done
}

stop_db() { mariadb-admin --no-defaults --socket="$SOCKET" -uroot shutdown; }

dotnet build Backend.sln -nologo -v q
start_db
case "${1:-}" in
  test)
    RUNNER=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
    STATUS=0
    mono "$RUNNER" tests/Backend.Tests/bin/Debug/net48/Backend.Tests.dll -noshadow || STATUS=$?
    [ -z "$STARTED" ] || stop_db
    exit $STATUS
    ;;
  start)
    exec mono lannoTia/host/bin/Debug/net48/NextApiHost.exe
    ;;
esac
