#!/usr/bin/env bash
# Builds the host stand-in, the plug-in, the link handler and the tests into build/, then runs the
# tests under Mono on a virtual display.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build tests/LinkToACT.Tests.vbproj -nologo -v quiet
export MONO_IOMAP=all
export TEMP="${TEMP:-$(mktemp -d)}"
cd build
status=0
timeout 900 xvfb-run -a mono xunit.console.exe LinkToACT.Tests.dll -noshadow -parallel none -xml results.xml || status=$?
python3 -c 'import sys, xml.etree.ElementTree as E; a = E.parse(sys.argv[1]).getroot().find("assembly"); print(a.get("passed"), "passed,", int(a.get("failed")) + int(a.get("errors")), "failed")' results.xml
exit $status
