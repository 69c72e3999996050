#!/bin/bash
# Builds the whole solution and runs every test under Mono (inside xvfb-run when there is no
# display), then prints "N passed, N failed". Exits non-zero when the build or any test fails.
set -e
cd "$(dirname "$0")/.."
dotnet build IntersectionBuilder.slnx -nologo -v q
packages=$(dotnet nuget locals global-packages -l | sed 's/^[^:]*: *//')
out=tests/bin/Debug/net48
run=(mono "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" "$out/IntersectionBuilder.Tests.dll" -noshadow -xml "$out/result.xml")
export MONO_IOMAP=all
if [ -n "$DISPLAY" ]; then "${run[@]}" || true; else xvfb-run -a -s "-screen 0 1280x1024x24" "${run[@]}" || true; fi
python3 - "$out/result.xml" <<'PY'
import sys, xml.etree.ElementTree as ET
a = ET.parse(sys.argv[1]).getroot().find('assembly')
passed, failed, skipped = int(a.get('passed')), int(a.get('failed')) + int(a.get('errors', 0)), int(a.get('skipped'))
print(f"{passed} passed, {failed} failed" + (f", {skipped} skipped" if skipped else ""))
sys.exit(1 if failed or not passed else 0)
PY
