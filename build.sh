#!/bin/sh
# Builds the whole suite into bin/: the Access driver stand-in, then every part (Suite.sln).
set -e
cd "$(dirname "$0")"
stubs/accessodbc/build.sh bin/odbc
dotnet build Suite.sln -nologo -v q -clp:ErrorsOnly
