#!/usr/bin/env bash
# Installs and starts what the tests need (Mono, Xvfb, MariaDB with the schema and the installer's
# database user), builds, and runs the tests under a virtual display.
set -euo pipefail
cd "$(dirname "$0")/.."

if ! command -v mono >/dev/null || ! command -v xvfb-run >/dev/null || ! command -v mysqld_safe >/dev/null || ! command -v openssl >/dev/null; then
    apt-get update -qq
    DEBIAN_FRONTEND=noninteractive apt-get install -y -qq mono-complete xvfb mariadb-server openssl >/dev/null
fi
if ! mysqladmin -uroot ping >/dev/null 2>&1; then
    (mysqld_safe >/dev/null 2>&1 &)
    for _ in $(seq 60); do mysqladmin -uroot ping >/dev/null 2>&1 && break; sleep 1; done
fi
mysql -uroot < src/cpm.sql
for host in localhost 127.0.0.1; do
    mysql -uroot -e "CREATE USER IF NOT EXISTS 'ucpinstall'@'$host' IDENTIFIED BY 'ucpinstall'; GRANT ALL ON cpm.* TO 'ucpinstall'@'$host';"
done

dotnet build tests/ucpInstall.Tests.vbproj -nologo -v q
cd tests/bin/Debug/net48
# -noreset: Mono opens the display, closes it and opens it again at once, and a server that resets when
# its last client leaves drops that second connection ("Could not open display").
MONO_IOMAP=all xvfb-run -a -s "-screen 0 1280x1024x24 -noreset" mono xunit.console.exe ucpInstall.Tests.dll -noshadow
