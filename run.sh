#!/bin/sh
# ./run.sh test | morisoba | morisobapc
set -e
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build morisoba.slnx -v q -nologo -clp:ErrorsOnly
case "$1" in
test) xvfb-run -a dotnet test morisoba.slnx --no-build --blame-hang-timeout 2min ;;
morisoba) exec mono 001_morisoba/src/bin/Debug/net48/morisoba.exe ;;
*) echo "usage: $0 test|morisoba|morisobapc"; exit 2 ;;
esac
