#!/bin/bash
# Builds every part, stand-in, example and test, then runs all tests under Mono and Xvfb.
set -e
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build FensaRex.slnx -nologo -v q -clp:ErrorsOnly
RUNNER=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
mkdir -p out
rm -f out/*.xml
status=0
# One process a test assembly: the programs under test keep process-wide state (WinForms, the stand-ins).
# -noreset: the X server stays up when a test's child program, its only client so far, disconnects.
for tests in tests/*/bin/Debug/*.Tests.dll tests/*/bin/Debug/*.Tests.exe; do
  [ -f "$tests" ] || continue
  xvfb-run -a -s "-screen 0 1280x1024x24 -noreset" mono "$RUNNER" "$tests" -noappdomain -parallel none -nologo -xml "out/$(basename "$tests").xml" || status=$?
done
python3 - <<'PY'
import glob, xml.etree.ElementTree as ET
r = [a for f in glob.glob("out/*.xml") for a in ET.parse(f).getroot().findall("assembly")]
passed = sum(int(a.get("passed")) for a in r); failed = sum(int(a.get("failed")) + int(a.get("errors", 0)) for a in r)
print(f"{passed} passed, {failed} failed, {sum(int(a.get('skipped')) for a in r)} skipped")
PY
exit $status
