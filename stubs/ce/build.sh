#!/usr/bin/env bash
# Builds libcestub.so, the stand-in for the Windows CE system DLLs (see cestub.c).
# Usage: stubs/ce/build.sh [output file]   (default: stubs/ce/libcestub.so)
set -euo pipefail
here="$(cd "$(dirname "$0")" && pwd)"
out="${1:-$here/libcestub.so}"
gcc -shared -fPIC -O2 -Wall -Wextra -fvisibility=hidden -o "$out" "$here/cestub.c"
