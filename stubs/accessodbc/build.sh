#!/bin/sh
# Builds the Access ODBC driver stand-in into $1 (default: bin/odbc beside the suite) and writes the
# odbcinst.ini that registers it; point ODBCSYSINI at that folder.
set -e
here=$(cd "$(dirname "$0")" && pwd)
out=${1:-$here/../../bin/odbc}
mkdir -p "$out"; out=$(cd "$out" && pwd)
lib=$(dpkg -L libsqliteodbc | grep '/libsqlite3odbc\.so$' | head -1)
dir=$(dirname "$lib")
gcc -shared -fPIC -O2 -o "$out/libaccessodbc.so" "$here/accessodbc.c" \
    -DSQLITE_ODBC_LIB="\"$lib\"" -L"$dir" -Wl,--no-as-needed -l:libsqlite3odbc.so -Wl,-rpath,"$dir" -ldl
printf '[Microsoft Access Driver (*.mdb)]\nDescription=Access driver stand-in over SQLite\nDriver=%s\nSetup=%s\nUsageCount=1\n' \
    "$out/libaccessodbc.so" "$out/libaccessodbc.so" > "$out/odbcinst.ini"
: > "$out/odbc.ini"
