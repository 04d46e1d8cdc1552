#!/usr/bin/env bash
# Builds and tests Prilaro on this machine, or serves it at http://127.0.0.1:8080/ until stopped:
#   bash run.sh test
#   bash run.sh start
# It installs what is missing, starts MariaDB where it is not running, loads db/schema.sql, serves
# src/ with fastcgi-mono-server4 behind nginx (nginx.conf), and stops at the end what it started.
set -eu
cd "$(dirname "$0")"

started_db=""
site=""
stop() {
    if [ -n "$site" ]; then kill $site; fi
    if [ -n "$started_db" ]; then mysqladmin shutdown; fi
}
trap stop EXIT
trap 'exit 130' INT TERM

serve() {
    fastcgi-mono-server4 /applications=/:"$PWD/src" /socket=tcp:127.0.0.1:9000 &
    site="$!"
    nginx -p "$PWD/" -c nginx.conf &
    site="$site $!"
    until curl -sf -o /dev/null http://127.0.0.1:8080/images/Image1.png; do sleep 1; done
}

packages="mono-runtime mono-fastcgi-server4 mariadb-server nginx-light curl"
if ! dpkg -s $packages >/dev/null 2>&1; then
    apt-get update -q
    DEBIAN_FRONTEND=noninteractive apt-get install -y -q $packages
fi

if ! mysqladmin ping --silent 2>/dev/null; then
    mkdir -p /run/mysqld
    chown mysql:mysql /run/mysqld
    mysqld_safe --user=mysql >/dev/null 2>&1 &
    started_db=1
    until mysqladmin ping --silent 2>/dev/null; do sleep 1; done
fi
mysql < db/schema.sql

case "${1:-}" in
test)
    dotnet build tests/Prilaro.Tests.vbproj
    serve
    packages_dir=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
    mono "$packages_dir/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe" \
        tests/bin/Debug/net48/Prilaro.Tests.dll
    ;;
start)
    dotnet build src/Prilaro.vbproj
    serve
    echo "Prilaro is served at http://127.0.0.1:8080/ until Ctrl-C."
    wait
    ;;
*)
    echo "usage: bash run.sh test | bash run.sh start" >&2
    exit 2
    ;;
esac
