#!/usr/bin/env bash
# Builds everything, loads fresh databases, starts the web program, and runs every test
# assembly under Mono (in a virtual X display, for the desktop forms). Prints the totals last.
set -euo pipefail
top=$(cd "$(dirname "$0")" && pwd); cd "$top"
./build.sh
db/setup.sh --fresh
./web.sh >/dev/null
export MONO_IOMAP=all
shopt -s nullglob
mapfile -t dlls < <(for p in tests/*/*.*proj; do d=$(dirname "$p"); n=$(basename "${p%.*}"); echo "$d/bin/Debug/net48/$n.dll"; done)
status=0
if [ ${#dlls[@]} -gt 0 ]; then
  runner=$(ls -d ~/.nuget/packages/xunit.runner.console/*/tools/net48 | sort -V | tail -1)/xunit.console.exe
  xvfb-run -a -s "-screen 0 1280x1024x24" mono "$runner" "${dlls[@]}" -noshadow -xml .run/tests.xml || status=$?
  sum() { grep -o '<assembly [^>]*' .run/tests.xml | grep -o " $1=\"[0-9]*\"" | grep -o '[0-9]*' | awk '{s+=$1} END {print s+0}'; }
  passed=$(sum passed); failed=$(( $(sum failed) + $(sum errors) ))
else
  passed=0; failed=0
fi
./web.sh stop
echo "$passed passed, $failed failed"
exit $status
