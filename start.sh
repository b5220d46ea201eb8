#!/bin/sh
# Starts one program of the suite from bin/ under Mono, with the stand-ins' settings:
#   ./start.sh NAME   (NAME: ValidationUtility, WindowsApplication1, Form1Xml, iTaxLink, ITR3, ITR6,
#                      JALRIVIA2FXML, OBLELIX)
here=$(cd "$(dirname "$0")" && pwd)
export MONO_IOMAP=all ODBCSYSINI="$here/bin/odbc"
name=$1; shift
# 002's Form2 (shown by WindowsApplication1 and by ITR6) opens the tax site's challan pages: Mono's
# WebBrowser gets the engine stand-in (bin/mono-webkit.dll), which fetches the site's fixed address from
# the site stand-in (bin/TanSite.exe) on this machine; the site ends when the program ends.
tansite() {
  port=${TANSITE_PORT:-$((20000 + $$ % 10000))}   # one port a run, so that runs side by side keep apart
  export MONO_BROWSER_ENGINE=webkit
  export WEBENGINE_MAP="https://onlineservices.tin.nsdl.com/etaxnew/=http://127.0.0.1:$port/etaxnew/"
  mono "$here/bin/TanSite.exe" "$port" "${TANSITE_RECORDS:-$here/stubs/tansite/records.txt}" $$ &
}
case "$name" in
  WindowsApplication1|ITR6) tansite ;;
  JALRIVIA2FXML) export FONTCONFIG_FILE="$here/stubs/fonts/fonts.conf" ;;   # button captions (stubs/fonts)
esac
exec mono "$here/bin/$name.exe" "$@"
