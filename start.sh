#!/usr/bin/env bash
# Starts one program of the product on this machine: bash start.sh example|web|gprs|server
#   data          create the databases and the INI files from the shipped SQL when they are absent
#   stop-<name>   stop what "start.sh <name>" started
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all LD_LIBRARY_PATH="$PWD/stubs/Win32/lib${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH}"
case "${1:-}" in
  data)
    ;;
  *)
    echo "usage: bash start.sh example|web|gprs|server|data|stop-<name>" >&2; exit 2;;
esac
