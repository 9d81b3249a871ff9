#!/usr/bin/env bash
# Starts the program: the stand-in database server (with the schema and the sample head-office
# data when it is new), then H0601MH.exe under Mono from its own folder, under Xvfb when there is
# no display.
set -e
root=$(cd "$(dirname "$0")/.." && pwd)
cd "$root"
bash stubs/Oracle.DataAccess/server.sh start
if ! mariadb --socket=.db/mysqld.sock -uroot -e 'select 1 from H0601MH.SYSTM' >/dev/null 2>&1; then
  bash stubs/Oracle.DataAccess/server.sh load H0601MH
  mariadb --socket=.db/mysqld.sock -uroot H0601MH < stubs/db/sample.sql
fi
# The printer: where the machine has none, a cups-pdf queue stands in for the shop printer
# (Debian: cups, cups-bsd, cups-client, printer-driver-cups-pdf); it writes each print to ~/PDF.
if command -v cupsd >/dev/null; then
  lpstat -r | grep -q "is running" || cupsd
  [ -n "$(lpstat -e)" ] || { lpadmin -p PDF -E -v cups-pdf:/ -m lsb/usr/cups-pdf/CUPS-PDF_opt.ppd && lpadmin -d PDF; }
fi
dotnet build src/H0601MH.vbproj -v q -nologo >/dev/null
cd src/bin/Debug/net48
export MONO_IOMAP=all
. "$root/stubs/handheld/env.sh"   # the stand-in handheld's cable on the COM port of INI\Handy_B.xml
handheld_env "$PWD"
if [ -z "$DISPLAY" ]; then exec xvfb-run -a -s "-screen 0 1280x1024x24" mono H0601MH.exe "$@"; fi
exec mono H0601MH.exe "$@"
