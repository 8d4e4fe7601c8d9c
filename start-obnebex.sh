#!/bin/bash
# Starts ObneBex here: builds it, starts the stand-ins of stubs/ for the ORCA server (port
# ORCA_PORT, 18000) and the AHIS server (port AHIS_PORT, 18001, uploads in $HOME/ahis-uploads), gives
# it an X display with a tray (Xvfb and trayer) when none is set, and runs it under Mono with
# MONO_IOMAP=all. What it started ends with it.
set -eu
cd "$(dirname "$0")"
dotnet build 002_ObneBex/src/ObneBex.vbproj -nologo -v q
trap 'kill $(jobs -p) 2>/dev/null' EXIT
python3 stubs/orca_stub.py "${ORCA_PORT:-18000}" &
python3 stubs/ahis_stub.py "${AHIS_PORT:-18001}" "$HOME/ahis-uploads" &
if [ -z "${DISPLAY:-}" ]; then
    export DISPLAY=:99
    Xvfb "$DISPLAY" -screen 0 1280x1024x24 &
    sleep 1
    trayer --edge top --align right --widthtype pixel --width 120 --heighttype pixel --height 24 &
fi
mkdir -p "$HOME/Downloads"
MONO_IOMAP=all mono 002_ObneBex/src/bin/Debug/net48/obnebex.exe
