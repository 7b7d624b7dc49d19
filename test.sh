#!/usr/bin/env bash
# Builds the whole solution and runs the xunit tests under Mono (headless through xvfb-run).
set -euo pipefail
cd "$(dirname "$0")"
dotnet build ELSmobile.sln -c Release -nologo -v q -clp:ErrorsOnly
runner="$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
rc=0
MONO_IOMAP=all xvfb-run -a mono "$runner" tests/bin/Release/net48/ELStests.dll -noshadow -parallel none -xml tests/bin/results.xml || rc=$?
python3 - <<'PY'
import xml.etree.ElementTree as E
a = E.parse("tests/bin/results.xml").getroot().find("assembly")
print(f"{a.get('passed')} passed, {a.get('failed')} failed, {a.get('skipped')} skipped")
PY
exit $rc
