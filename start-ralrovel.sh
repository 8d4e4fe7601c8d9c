#!/bin/bash
# Starts RalroVel, the patch applier, here: installs both programs (install.sh) into INSTALL_DIR,
# gives it an X display when none is set, and runs it from there under Mono with MONO_IOMAP=all;
# it applies INSTALL_DIR/PatchArchives, if there is one, and starts ObneBex again.
set -eu
cd "$(dirname "$0")"
export INSTALL_DIR="${INSTALL_DIR:-$HOME/Quarirel/ObneBex}" MONO_IOMAP=all
./install.sh > /dev/null
trap 'kill $(jobs -p) 2>/dev/null' EXIT
if [ -z "${DISPLAY:-}" ]; then
    export DISPLAY=:99
    Xvfb "$DISPLAY" -screen 0 1280x1024x24 &
    sleep 1
fi
mono "$INSTALL_DIR/RalroVel.exe" || true
while pgrep -f "$INSTALL_DIR/" > /dev/null; do sleep 1; done
