#!/bin/bash
# Starts ObneBex here: builds it, gives it an X display with a tray (Xvfb and trayer) when none is
# set, and runs it under Mono with MONO_IOMAP=all.
set -eu
cd "$(dirname "$0")"
dotnet build 002_ObneBex/src/ObneBex.vbproj -nologo -v q
if [ -z "${DISPLAY:-}" ]; then
    export DISPLAY=:99
    Xvfb "$DISPLAY" -screen 0 1280x1024x24 &
    sleep 1
    trayer --edge top --align right --widthtype pixel --width 120 --heighttype pixel --height 24 &
fi
mkdir -p "$HOME/Downloads"
MONO_IOMAP=all mono 002_ObneBex/src/bin/Debug/net48/obnebex.exe
