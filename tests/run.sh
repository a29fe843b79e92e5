#!/usr/bin/env bash
# Builds the whole solution and runs the tests under Mono; ends with "N passed, N failed".
set -u
cd "$(dirname "$0")/.."
dotnet build XenBackup.sln -m:1 -nologo -v:q -clp:ErrorsOnly || exit 1
export MONO_IOMAP=all
export MONO_REGISTRY_PATH="$(mktemp -d)"  # the tests' own registry
runner="$(dotnet nuget locals global-packages -l | sed 's/^[^:]*: *//')/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
xvfb-run -a -s "-screen 0 1280x1024x24" mono "$runner" bin/XenBackup.Tests.dll -noshadow -noappdomain -parallel none -xml bin/test-results.xml
rc=$?
python3 - <<'PY' || rc=1
import xml.etree.ElementTree as E
a = E.parse("bin/test-results.xml").getroot().find("assembly")
print(f"{a.get('passed')} passed, {int(a.get('failed')) + int(a.get('errors', 0))} failed")
PY
exit $rc
