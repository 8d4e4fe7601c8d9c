#!/bin/bash
# Starts ObneBex here: installs both programs (install.sh) into INSTALL_DIR, starts the stand-ins of
# stubs/ for the ORCA server (port 18000), the AHIS server (port 18001, uploads in
# $HOME/ahis-uploads) and the update site (port 18002, files of $HOME/update-site), gives it an X
# display with a tray (Xvfb and trayer) when none is set, and runs it under Mono with
# MONO_IOMAP=all. What it started ends once no program of the install folder runs any more (an
# update restarts ObneBex from there).
set -eu
cd "$(dirname "$0")"
export INSTALL_DIR="${INSTALL_DIR:-$HOME/Quarirel/ObneBex}" MONO_IOMAP=all
./install.sh > /dev/null
trap 'kill $(jobs -p) 2>/dev/null' EXIT
mkdir -p "$HOME/Downloads" "$HOME/update-site"
python3 stubs/orca_stub.py 18000 &
python3 stubs/ahis_stub.py 18001 "$HOME/ahis-uploads" &
python3 stubs/update_site.py 18002 "$HOME/update-site" &
if [ -z "${DISPLAY:-}" ]; then
    export DISPLAY=:99
    Xvfb "$DISPLAY" -screen 0 1280x1024x24 &
    sleep 1
    trayer --edge top --align right --widthtype pixel --width 120 --heighttype pixel --height 24 &
fi
mono "$INSTALL_DIR/obnebex.exe" || true
while pgrep -f "$INSTALL_DIR/" > /dev/null; do sleep 1; done
