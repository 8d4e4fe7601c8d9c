#!/bin/bash
# Builds both programs and the tests, then runs the tests under Mono and Xvfb with a HOME of their
# own (Mono keeps the registry and the Downloads folder under it). Last line: N passed, N failed.
set -eu
cd "$(dirname "$0")"
dotnet build ObneBex.Tests.vbproj -nologo -v q
packages=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')
export HOME=$(mktemp -d) MONO_IOMAP=all
mkdir -p "$HOME/Downloads"
xvfb-run -a -s "-screen 0 1280x1024x24" \
    mono "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
    bin/Debug/net48/ObneBex.Tests.exe -noappdomain -parallel none -xml "$HOME/results.xml" || true
python3 - "$HOME/results.xml" <<'PY'
import sys, xml.etree.ElementTree as ET
runs = ET.parse(sys.argv[1]).getroot().findall('assembly')
passed = sum(int(a.get('passed')) for a in runs)
failed = sum(int(a.get('failed')) + int(a.get('errors', 0)) for a in runs)
print(f'{passed} passed, {failed} failed')
sys.exit(1 if failed or not passed else 0)
PY
