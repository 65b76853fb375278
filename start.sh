#!/usr/bin/env bash
# Starts one program of the product on this machine: bash start.sh example|web|gprs|server
#   data          create the databases and the INI files from the shipped SQL when they are absent
#   stop-<name>   stop what "start.sh <name>" started
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all LD_LIBRARY_PATH="$PWD/stubs/Win32/lib${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH}"
# Writes INI file $2 from its template $1 when it is absent: INI files name folders by full path,
# so @WEB_DIR@ becomes the web app's folder of this checkout.
ini_from() {
  [ -f "$2" ] && return
  local ini; ini=$(<"$1")
  printf '%s\n' "${ini//@WEB_DIR@/"$PWD/StaffTracker.WEB/src/"}" >"$2"
}
# Builds everything (bash build.sh) when a program's build output $1 is absent.
built() {
  [ -f "$1" ] || bash build.sh
}
case "${1:-}" in
  data)
    d=StaffTracker.WEB/src/Data
    for db in StaffTrackerSystem StaffTracker; do
      if [ ! -f "$d/$db.mdb" ]; then
        rm -f "$d/$db.new.mdb"
        sqlite3 "$d/$db.new.mdb" <"$d/$db.sql" >/dev/null
        mv "$d/$db.new.mdb" "$d/$db.mdb"
      fi
    done
    ini_from "$d/Staff Tracker.ini.template" "$d/Staff Tracker.ini"
    ;;
  server)
    built StaffTracker.WEB/src/bin/StaffTrackerSERVER.exe
    bash start.sh data
    mkdir -p .run
    if [ -z "${DISPLAY:-}" ]; then
      # No screen here: a virtual one (Xvfb), which ends when the program ends.
      rm -f .run/server.display
      Xvfb -displayfd 3 -nolisten tcp 3>.run/server.display >/dev/null 2>&1 & xvfb=$!
      while [ ! -s .run/server.display ]; do kill -0 $xvfb; sleep 0.2; done
      export DISPLAY=":$(cat .run/server.display)"
    fi
    rm -f .run/server.pid
    ( mono StaffTracker.WEB/src/bin/StaffTrackerSERVER.exe & echo $! >.run/server.pid; wait $! || true
      [ -z "${xvfb:-}" ] || kill $xvfb ) >.run/server.log 2>&1 &
    while [ ! -s .run/server.pid ]; do sleep 0.2; done
    echo "Staff Tracker Server is running on DISPLAY $DISPLAY (process $(cat .run/server.pid)); it stops from its Quit button, or: kill $(cat .run/server.pid)";;
  example)
    built GarsaVia.Web.UI.SmartLinks/example/bin/GarsaVia.Web.UI.SmartLinks.dll
    bash serve.sh start GarsaVia.Web.UI.SmartLinks/example 8081
    echo "SmartLinks example: http://127.0.0.1:8081/Default.aspx";;
  stop-example)
    bash serve.sh stop 8081;;
  web)
    built StaffTracker.WEB/src/bin/StaffTracker.WEB.dll
    bash start.sh data
    bash serve.sh start StaffTracker.WEB/src 8082
    echo "Staff Tracker.WEB: http://127.0.0.1:8082/wfrmLoadLogin.aspx";;
  stop-web)
    bash serve.sh stop 8082;;
  gprs)
    built StaffTracker.GPRS/src/bin/StaffTrackerGPRS.dll
    bash start.sh data
    g=StaffTracker.GPRS/src
    # SystemPath names the web app's folder, whose Data/ the phone app shares.
    ini_from "$g/Staff Tracker GPRS.ini.template" "$g/Staff Tracker GPRS.ini"
    bash serve.sh start "$g" 8083
    echo "Staff Tracker GPRS: http://127.0.0.1:8083/mwfrmSplash.aspx";;
  stop-gprs)
    bash serve.sh stop 8083;;
  *)
    echo "usage: bash start.sh example|web|gprs|server|data|stop-<name>" >&2; exit 2;;
esac
