#!/usr/bin/env bash
# Builds everything, starts what the tests talk to, and runs every test: bash test.sh
set -uo pipefail
cd "$(dirname "$0")"
bash build.sh || exit 1
export MONO_IOMAP=all LD_LIBRARY_PATH="$PWD/stubs/Win32/lib${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH}"
if [ -z "${DISPLAY:-}" ]; then Xvfb :99 -nolisten tcp >/dev/null 2>&1 & XVFB=$!; export DISPLAY=:99; fi
SITES="example gprs web"
trap 'for s in $SITES; do bash start.sh stop-$s >/dev/null 2>&1; done; bash serve.sh stop 8084; [ -n "${XVFB:-}" ] && kill $XVFB' EXIT
bash start.sh data
for s in $SITES; do bash start.sh "$s" || exit 1; done
bash serve.sh start tests/SmartLinks.Tests/pages 8084 || exit 1   # the SmartLinks test pages
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe)
mkdir -p .run
pass=0; fail=0
for dll in tests/*/bin/Debug/*.Tests.dll; do
  [ -f "$dll" ] || continue
  xml=".run/$(basename "$dll" .dll).xml"
  mono "$runner" "$dll" -noshadow -parallel none -xml "$xml"
  p=$(grep -o '<assembly [^>]*' "$xml" | grep -o ' passed="[0-9]*"' | grep -o '[0-9]*' | head -1)
  f=$(grep -o '<assembly [^>]*' "$xml" | grep -o ' failed="[0-9]*"' | grep -o '[0-9]*' | head -1)
  e=$(grep -o '<assembly [^>]*' "$xml" | grep -o ' errors="[0-9]*"' | grep -o '[0-9]*' | head -1)
  pass=$((pass + ${p:-0})); fail=$((fail + ${f:-1} + ${e:-0}))
done
echo "$pass passed, $fail failed"
[ "$fail" = 0 ] && [ "$pass" -gt 0 ]
