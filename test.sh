#!/usr/bin/env bash
# The one command: installs what is missing, builds every part and runs every test under Mono,
# on a display of its own.
set -e
cd "$(dirname "$0")"
./setup.sh
# One test assembly at a time: at once, they have been seen failing to open the display.
MONO_IOMAP=all xvfb-run -a dotnet test all.slnx --no-build -m:1
