#!/usr/bin/env bash
# Starts NorvoVex under Xvfb as its users start it, with what it needs on this machine
# (the CUPS printer for print previews, the local FTP stand-in). Builds it first.
set -euo pipefail
cd "$(dirname "$0")"
source scripts/env.sh
config=${CONFIG:-Release}
exe=src/bin/$config/net48/NorvoVex.exe
dotnet build src/NorvoVex.vbproj -c "$config" -nologo -v q
exec xvfb-run -a -s "-screen 0 1280x900x24" mono "$exe" "$@"
