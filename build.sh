#!/usr/bin/env bash
# Builds every part: the Win32 stand-in (gcc) and every project (dotnet SDK, net48), and puts the
# SmartLinks library with its licence provider into the example site's and the test pages' bin/.
set -euo pipefail
cd "$(dirname "$0")"
mkdir -p stubs/Win32/lib
for c in stubs/Win32/*.c; do
  [ -f "$c" ] && gcc -shared -fPIC -O2 -o "stubs/Win32/lib/lib$(basename "$c" .c).so" "$c"
done
for p in GarsaVia.Web.UI.SmartLinks/src/*.csproj GarsaVia.Web.UI.SmartLinks.Licensing/src/*.csproj stubs/*/*.vbproj StaffTracker.WEB/src/*.vbproj StaffTracker.GPRS/src/*.vbproj StaffTrackerSERVER/src/*.vbproj tests/*/*.csproj tests/*/*.vbproj; do
  [ -f "$p" ] || continue
  echo "== build $p"
  dotnet build "$p" -nologo -clp:ErrorsOnly -v q
done
for site in GarsaVia.Web.UI.SmartLinks/example tests/SmartLinks.Tests/pages; do
  mkdir -p $site/bin
  cp GarsaVia.Web.UI.SmartLinks/src/bin/Debug/*.dll $site/bin/
done
