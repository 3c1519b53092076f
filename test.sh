#!/usr/bin/env bash
# 全パートをビルドし、全テストを Mono の xunit コンソールランナーで走らせる。
set -euo pipefail
cd "$(dirname "$0")"
dotnet build nettalnotra.sln -nologo -v q
export MONO_IOMAP=all
RUNNER=~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe
set +e
mono "$RUNNER" tests/nettalnotraTests/bin/Debug/net48/nettalnotraTests.dll \
  tests/nettalnotraCSharpTests/bin/Debug/net48/nettalnotraCSharpTests.dll -noshadow > /tmp/nettalnotra-xunit.log 2>&1
rc=$?
set -e
cat /tmp/nettalnotra-xunit.log
# 'N passed, N failed' の行
awk '/GRAND TOTAL:/ { printf "%d passed, %d failed\n", $3 - $4 - $5 - $6, $4 + $5 }' /tmp/nettalnotra-xunit.log
exit $rc
