#!/usr/bin/env bash
# Starts the desktop program: builds it, creates the database if it is missing (db/setup.sh), and
# runs Correspondence.exe under Mono with the form and arguments given, on $DISPLAY or, without one,
# in a virtual display (xvfb-run). Example: ./desktop.sh tracking 1001
set -euo pipefail
top=$(cd "$(dirname "$0")" && pwd)
"$top/db/setup.sh"
dotnet build "$top/src/Correspondence/Correspondence.csproj" -nologo -v q >/dev/null
export MONO_IOMAP=all
exe="$top/src/Correspondence/bin/Debug/net48/Correspondence.exe"
if [ -n "${DISPLAY:-}" ]; then
  exec mono "$exe" "$@"
fi
exec xvfb-run -a -s "-screen 0 1280x1024x24" mono "$exe" "$@"
