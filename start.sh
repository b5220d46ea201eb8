#!/bin/sh
# Starts one program of the suite from bin/ under Mono, with the stand-ins' settings:
#   ./start.sh NAME   (NAME: ValidationUtility, WindowsApplication1, Form1Xml, iTaxLink, ITR3, ITR6,
#                      JALRIVIA2FXML, OBLELIX)
here=$(cd "$(dirname "$0")" && pwd)
export MONO_IOMAP=all ODBCSYSINI="$here/bin/odbc"
name=$1; shift
exec mono "$here/bin/$name.exe" "$@"
