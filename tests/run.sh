#!/usr/bin/env bash
# Builds everything and runs the tests under Mono (Xvfb, MONO_IOMAP=all) against the MariaDB stand-in server.
set -e
cd "$(dirname "$0")/.."
bash stubs/Oracle.DataAccess/server.sh start
bash stubs/Oracle.DataAccess/server.sh load H0601MH_TEST
mariadb --socket=.db/mysqld.sock -uroot H0601MH_TEST < stubs/db/sample.sql
dotnet build H0601MH.sln -v q -nologo
out=tests/H0601MH.Tests/bin/Debug/net48
cd "$out"
. ../../../../../stubs/handheld/env.sh   # the stand-in handheld's cable, COM1 in the program's folder
handheld_env "$PWD" 1
MONO_IOMAP=all xvfb-run -a mono xunit.console.exe H0601MH.Tests.dll -noshadow -parallel none "$@"
