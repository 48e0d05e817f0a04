#!/bin/bash
# Builds every part, stand-in, example and test, then runs all tests under Mono and Xvfb.
set -e
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build FensaRex.slnx -nologo -v q -clp:ErrorsOnly
RUNNER=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
mkdir -p out
status=0
xvfb-run -a mono "$RUNNER" $(ls tests/*/bin/Debug/*.Tests.dll tests/*/bin/Debug/*.Tests.exe 2>/dev/null) -noappdomain -parallel none -xml out/tests.xml || status=$?
python3 - <<'PY'
import xml.etree.ElementTree as ET
r = ET.parse("out/tests.xml").getroot().findall("assembly")
passed = sum(int(a.get("passed")) for a in r); failed = sum(int(a.get("failed")) + int(a.get("errors", 0)) for a in r)
print(f"{passed} passed, {failed} failed, {sum(int(a.get('skipped')) for a in r)} skipped")
PY
exit $status
