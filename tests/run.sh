#!/usr/bin/env bash
# Installs what is missing (Mono with Windows Forms, Xvfb; run as root), builds the library, the
# stand-ins, the example and the tests, then runs the tests under Xvfb.
set -euo pipefail
cd "$(dirname "$0")/.."
pacchetti="mono-runtime libmono-system-windows-forms4.0-cil xvfb xauth"
dpkg -s $pacchetti >/dev/null 2>&1 || { apt-get update -qq && DEBIAN_FRONTEND=noninteractive apt-get install -y -qq $pacchetti; }
dotnet build -nologo -v q example/Example.vbproj
dotnet build -nologo -v q tests/Tests.vbproj
xvfb-run -a -s "-screen 0 1024x768x24" timeout 600 mono tests/bin/Debug/net48/Tests.exe
