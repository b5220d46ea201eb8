#!/bin/sh
# Makes the empty databases (SQLite files named *.mdb, read through the Access driver stand-in)
# in folder $1 from the schema files beside this script: makedb.sh DIR [Name ...] (default: all).
set -e
here=$(cd "$(dirname "$0")" && pwd)
dir=$1; shift
mkdir -p "$dir"
[ $# -gt 0 ] || set -- $(cd "$here" && ls *.sql | sed 's/\.sql$//')
for name in "$@"; do
    rm -f "$dir/$name.mdb"
    sqlite3 "$dir/$name.mdb" < "$here/$name.sql"
done
