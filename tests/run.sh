#!/bin/bash
# Builds the whole solution and runs every test assembly under Mono (xvfb for the WinForms controls).
set -e
cd "$(dirname "$0")/.."
dotnet build TORVONIX.sln -nologo -v q -clp:ErrorsOnly
RUNNER="$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
export MONO_IOMAP=all
rm -rf TestResults; mkdir -p TestResults
status=0
for dll in tests/*/bin/Debug/net48/*.Tests.dll; do
  xvfb-run -a mono "$RUNNER" "$dll" -parallel none -xml "TestResults/$(basename "$dll" .dll).xml" || status=1
done
python3 - <<'PY'
import glob, xml.etree.ElementTree as ET
p = f = 0
for x in glob.glob("TestResults/*.xml"):
    for a in ET.parse(x).getroot().iter("assembly"):
        p += int(a.get("passed", 0)); f += int(a.get("failed", 0)) + int(a.get("errors", 0))
print(f"{p} passed, {f} failed")
PY
exit $status
