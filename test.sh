#!/bin/bash
# Installs what is missing, builds DDMSprocess with its tests, and runs the tests under Xvfb.
set -e
cd "$(dirname "$0")"
if ! command -v mono >/dev/null || ! command -v xvfb-run >/dev/null; then
    apt-get update && DEBIAN_FRONTEND=noninteractive apt-get install -y mono-complete xvfb xauth
fi
dotnet build DDMSprocess/tests/DDMSprocess.Tests.vbproj
packages="$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')"
MONO_IOMAP=all xvfb-run -a mono "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
    DDMSprocess/tests/bin/Debug/net48/DDMSprocess.Tests.dll
