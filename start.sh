#!/usr/bin/env bash
# Builds and starts the host stand-in with the plug-in loaded: ./start.sh [database] [language]
# The database defaults to the sample, the language (DE, NL, FR, US) to US.
set -euo pipefail
db="$(realpath -m "${1:-$(dirname "$0")/build/sample.db}")"
cd "$(dirname "$0")"
dotnet build src/LinkToACT.vbproj -nologo -v quiet
dotnet build linktoact/linktoact.vbproj -nologo -v quiet
export MONO_IOMAP=all
export TEMP="${TEMP:-/tmp}"
if [ -n "${DISPLAY:-}" ]; then
  exec mono build/Act.exe "$db" "${2:-US}"
else
  exec xvfb-run -a mono build/Act.exe "$db" "${2:-US}"
fi
