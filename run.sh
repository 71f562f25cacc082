#!/bin/sh
# ./run.sh test | morisoba | morisobapc
set -e
cd "$(dirname "$0")"
export MONO_IOMAP=all
# the Windows calls of the receiver (KERNEL32, SHELL32) come from stubs/win32
mkdir -p stubs/win32/bin
gcc -shared -fPIC -O2 -o stubs/win32/bin/libKERNEL32.so stubs/win32/win32.c
cp stubs/win32/bin/libKERNEL32.so stubs/win32/bin/libSHELL32.so
export LD_LIBRARY_PATH="$PWD/stubs/win32/bin${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH}"
dotnet build morisoba.slnx -v q -nologo -clp:ErrorsOnly
case "$1" in
test) for t in tests/*/; do xvfb-run -a dotnet test "$t" --no-build --blame-hang-timeout 2min; done ;;
morisoba) exec mono 001_morisoba/src/bin/Debug/net48/morisoba.exe ;;
morisobapc) exec mono 002_morisobapc/src/bin/Debug/net48/morisobapc.exe ;;
*) echo "usage: $0 test|morisoba|morisobapc"; exit 2 ;;
esac
