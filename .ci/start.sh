#!/usr/bin/env bash
# The README's start command: sets up (see setup.sh) and starts MT2421 on this machine's
# database and CUPS-PDF printer. The optional argument 1-6 preselects the period option.
set -euo pipefail
cd "$(dirname "$0")/.."
bash .ci/setup.sh
cd src/bin/Debug/net48
if [ -n "${DISPLAY:-}" ]; then
  MONO_IOMAP=all exec mono MT2421.exe "$@"
else
  MONO_IOMAP=all exec xvfb-run -a -s "-screen 0 1280x1024x24" mono MT2421.exe "$@"
fi
