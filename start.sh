#!/usr/bin/env bash
# Builds the program and starts it under Mono (on a virtual display when there is no $DISPLAY).
set -euo pipefail
cd "$(dirname "$0")"
mkdir -p "/My Documents"
dotnet build PocketPC.slnx -c Release -nologo -v q
cd 003_PocketPC/src/bin/Release/net48
export MONO_IOMAP=all LANG=C.UTF-8 LC_ALL=C.UTF-8
if [ -n "${DISPLAY:-}" ]; then exec mono PocketPC.exe; else exec xvfb-run -a -s "-screen 0 480x640x24" mono PocketPC.exe; fi
