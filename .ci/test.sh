#!/usr/bin/env bash
# The README's test command: sets up (see setup.sh) on the test database mt2421_test,
# builds the tests and runs them with xunit's console runner under Mono and Xvfb.
set -euo pipefail
cd "$(dirname "$0")/.."
DB=mt2421_test bash .ci/setup.sh
dotnet build tests/MT2421.Tests.vbproj -nologo -v q
runner=$(find ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48 -name xunit.console.exe | head -1)
out=$(mktemp)
MONO_IOMAP=all xvfb-run -a -s "-screen 0 1280x1024x24" mono "$runner" tests/bin/Debug/net48/MT2421.Tests.dll -noshadow -noappdomain -parallel none | tee "$out"
# A run that ends before its summary (the program's End, say) has not run the tests.
read -r total errors failed < <(grep -oE 'Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+' "$out" | tail -1 | grep -oE '[0-9]+' | xargs) || true
[ -n "${failed:-}" ] || { echo "the test run ended before its summary"; exit 1; }
echo "$((total - errors - failed)) passed, $((errors + failed)) failed"
[ $((errors + failed)) -eq 0 ]
