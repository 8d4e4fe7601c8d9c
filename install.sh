#!/bin/bash
# Builds both programs and installs them into one folder, INSTALL_DIR ($HOME/Quarirel/ObneBex by
# default), the folder each program reads from its .exe.config (BELLATRA_ORCA_LINK_FOLDER_PATH,
# in place of C:\Quarirel\ObneBex\); ObneBex's update check downloads from UPDATE_URL
# (BELLATRA_ORCA_LINK_SUPPORT_DOWNLOADS_FOLDER_URL; the update site stand-in, http://127.0.0.1:18002/).
set -eu
cd "$(dirname "$0")"
install="${INSTALL_DIR:-$HOME/Quarirel/ObneBex}/"
for project in ObneBex/src/ObneBex.vbproj RalroVel/src/RalroVel.vbproj; do
    dotnet build "$project" -nologo -v q
done
mkdir -p "$install"
cp -r ObneBex/src/bin/Debug/net48/. RalroVel/src/bin/Debug/net48/. "$install"
settings="<appSettings><add key=\"BELLATRA_ORCA_LINK_FOLDER_PATH\" value=\"$install\" />"
settings="$settings<add key=\"BELLATRA_ORCA_LINK_SUPPORT_DOWNLOADS_FOLDER_URL\" value=\"${UPDATE_URL:-http://127.0.0.1:18002/}\" /></appSettings>"
sed -i "s#<configuration>#<configuration>$settings#" "$install/obnebex.exe.config" "$install/RalroVel.exe.config"
echo "$install"
