#!/usr/bin/env bash
# Builds every project in the build list (BackOffice.slnx) and runs the xunit tests under Mono.
# Prints one closing line: "N passed, N failed".
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all DOTNET_CLI_TELEMETRY_OPTOUT=1 DOTNET_NOLOGO=1
dotnet build BackOffice.slnx -c Release -nologo -v quiet
runner="${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
mkdir -p out && rm -f out/tests.xml
status=0
# the GUI tests need an X display: without one, they run on a virtual one (Xvfb)
x=""; [ -n "${DISPLAY:-}" ] || x="xvfb-run -a"
# the tests share GB, one object per process, so they run one at a time
# the season tests move the installation's folders (GBasic.GG7 keeps them in Mono's registry under HOME):
# the run gets a HOME of its own
home="$(mktemp -d)"
HOME="$home" $x mono "$runner" tests/bin/Release/net48/Tests.dll -noshadow -nologo -parallel none -xml out/tests.xml || status=$?
python3 - <<'PY'
import xml.etree.ElementTree as ET
r = ET.parse("out/tests.xml").getroot()
total = sum(int(a.get("total", 0)) for a in r.iter("assembly"))
failed = sum(int(a.get("failed", 0)) + int(a.get("errors", 0)) for a in r.iter("assembly"))
skipped = sum(int(a.get("skipped", 0)) for a in r.iter("assembly"))
print(f"{total - failed - skipped} passed, {failed} failed" + (f", {skipped} skipped" if skipped else ""))
PY
rm -rf "$home"
exit $status
