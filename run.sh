#!/usr/bin/env bash
# Builds and tests Prilaro on this machine: bash run.sh test
# It installs what is missing, starts MariaDB where it is not running, loads db/schema.sql, and stops
# at the end what it started.
set -eu
cd "$(dirname "$0")"

started_db=""
stop() {
    if [ -n "$started_db" ]; then mysqladmin shutdown; fi
}
trap stop EXIT

packages="mono-runtime mono-fastcgi-server4 mariadb-server nginx-light"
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
    packages_dir=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
    mono "$packages_dir/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe" \
        tests/bin/Debug/net48/Prilaro.Tests.dll
    ;;
*)
    echo "usage: bash run.sh test" >&2
    exit 2
    ;;
esac
