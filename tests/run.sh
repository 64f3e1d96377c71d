#!/usr/bin/env bash
# Builds both programs and the tests, then runs the tests under Mono (Xvfb gives the message
# boxes a display when there is none).
set -euo pipefail
cd "$(dirname "$0")/.."
dotnet build tests/ScoreTests/ScoreTests.vbproj -c Release -nologo -v q
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
set +e
xvfb-run -a mono "$runner" tests/ScoreTests/bin/Release/net48/ScoreTests.dll | tee /tmp/score-tests.log
rc=${PIPESTATUS[0]}
set -e
awk -F'[:,]' '/Total:/ {print $2 - $4 - $6 - $8 " passed, " $4 + $6 " failed"}' /tmp/score-tests.log
exit $rc
