#!/usr/bin/env bash
# The README's test command: sets up (see setup.sh) on the test database mt2421_test,
# builds the tests and runs them with xunit's console runner under Mono and Xvfb.
set -euo pipefail
cd "$(dirname "$0")/.."
DB=mt2421_test bash .ci/setup.sh
dotnet build tests/MT2421.Tests.vbproj -nologo -v q
runner=$(find ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48 -name xunit.console.exe | head -1)
MONO_IOMAP=all xvfb-run -a -s "-screen 0 1280x1024x24" mono "$runner" tests/bin/Debug/net48/MT2421.Tests.dll -noshadow -noappdomain -parallel none
