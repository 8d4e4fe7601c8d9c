#!/bin/bash
# Starts RalroVel, the patch applier, here: builds it, gives it an X display when none is set, and
# runs it under Mono with MONO_IOMAP=all.
set -eu
cd "$(dirname "$0")"
dotnet build 001_RalroVel/src/RalroVel.vbproj -nologo -v q
if [ -z "${DISPLAY:-}" ]; then
    export DISPLAY=:99
    Xvfb "$DISPLAY" -screen 0 1280x1024x24 &
    sleep 1
fi
MONO_IOMAP=all mono 001_RalroVel/src/bin/Debug/net48/RalroVel.exe
