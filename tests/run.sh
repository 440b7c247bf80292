#!/usr/bin/env bash
# Builds MT0103, its data classes and the Oracle client stand-in, starts the MariaDB from stubs/
# and runs the xunit tests under Mono (in Xvfb when there is no display).
set -eu
top=$(cd "$(dirname "$0")/.." && pwd)
bash "$top/stubs/start-mariadb.sh"
dotnet build "$top/tests/MT0103.Tests.vbproj" -nologo -v q -clp:ErrorsOnly
cd "$top/tests/bin/Debug/net48"
run() { MONO_IOMAP=all mono xunit.console.exe MT0103.Tests.dll -noappdomain "$@"; }
if [ -n "${DISPLAY:-}" ]; then run "$@" | tee /tmp/mt0103-tests.log; else xvfb-run -a bash -c "$(declare -f run); run $*" | tee /tmp/mt0103-tests.log; fi
rc=${PIPESTATUS[0]}
tail -1 /tmp/mt0103-tests.log | sed -nE 's/.*Total: ([0-9]+), Errors: ([0-9]+), Failed: ([0-9]+), Skipped: ([0-9]+).*/\1 \2 \3 \4/p' |
  { read -r t e f s && echo "tests: $((t - e - f - s)) passed, $((e + f)) failed, $s skipped"; } || true
exit "$rc"
