#!/bin/sh
# Builds everything and runs the tests (xunit under Mono, WinForms under Xvfb) against the site
# on http://127.0.0.1:8080/, which is started first when it does not answer.
set -e
cd "$(dirname "$0")/.."
curl -sf -o /dev/null http://127.0.0.1:8080/Config.aspx || sh scripts/start.sh
dotnet build tests/Tests.vbproj -v q -nologo -clp:"ErrorsOnly;NoSummary"
runner=$(find "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48" -name xunit.console.exe)
set +e
MONO_IOMAP=all xvfb-run -a mono "$runner" tests/bin/Debug/CyberCafe.Tests.dll -noshadow -xml .run/results.xml
rc=$?
python3 - <<'PY'
import xml.etree.ElementTree as ET
a = ET.parse('.run/results.xml').getroot().find('assembly')
print('%d passed, %d failed, %d skipped' % (int(a.get('passed')), int(a.get('failed')) + int(a.get('errors')), int(a.get('skipped'))))
PY
exit $rc
