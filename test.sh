#!/usr/bin/env bash
# Builds the program, its stand-ins and the tests, then runs the tests under Mono inside Xvfb.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build tests/CodeBase.Tests/CodeBase.Tests.vbproj -nologo -v:q -c Debug
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
set +e
MONO_IOMAP=all xvfb-run -a mono "$runner" tests/CodeBase.Tests/bin/Debug/net48/CodeBase.Tests.dll -noshadow 2>&1 | tee /tmp/codebase-tests.log
rc=${PIPESTATUS[0]}
set -e
line=$(grep -ao 'Total: [0-9]*, Errors: [0-9]*, Failed: [0-9]*, Skipped: [0-9]*' /tmp/codebase-tests.log | tail -1)
read -r total errors failed skipped <<<"$(echo "$line" | grep -o '[0-9]\+' | tr '\n' ' ')"
echo "$((total - errors - failed - skipped)) passed, $((failed + errors)) failed, ${skipped} skipped"
exit $rc
