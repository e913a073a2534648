#!/usr/bin/env bash
# Builds everything and runs the tests under Mono (xunit console runner) on a virtual display,
# with the stand-in servers the tests use on 127.0.0.1: the back office (vsftpd, stubs/ftp; needs
# root) and the mail server (aiosmtpd, stubs/smtp).
set -euo pipefail
cd "$(dirname "$0")"
mkdir -p "/My Documents"
dotnet build PocketPC.slnx -c Release -nologo -v q
bash stubs/ftp/start.sh
export PPC_CORREO=/tmp/ppc-correo CESTUB_OUT=/tmp/ppc-impresora
rm -rf "$PPC_CORREO"; mkdir -p "$CESTUB_OUT"
/usr/bin/python3 stubs/smtp/servidor_smtp.py "$PPC_CORREO" >/tmp/ppc-correo.log 2>&1 &
smtp_pid=$!
trap 'kill $smtp_pid 2>/dev/null || true' EXIT
for _ in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/25) 2>/dev/null && break; sleep 0.1; done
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
