#!/usr/bin/env bash
# Builds everything and runs the tests under Mono (xunit console runner) on a virtual display.
set -euo pipefail
cd "$(dirname "$0")"
mkdir -p "/My Documents"
dotnet build PocketPC.slnx -c Release -nologo -v q
export MONO_IOMAP=all LANG=C.UTF-8 LC_ALL=C.UTF-8
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
xml=$(mktemp)
rc=0
xvfb-run -a mono "$runner" tests/bin/Release/net48/PocketPC.Tests.dll -parallel none -noshadow -xml "$xml" "$@" || rc=$?
python3 - "$xml" <<'PY'
import sys, xml.etree.ElementTree as ET
a = ET.parse(sys.argv[1]).getroot().find("assembly")
print(f"{a.get('passed')} passed, {a.get('failed')} failed, {a.get('skipped')} skipped")
PY
exit $rc
