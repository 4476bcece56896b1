#!/bin/bash
# Installs what is missing, builds the program and its tests, and runs the tests under Xvfb.
set -e
cd "$(dirname "$0")"
. stubs/setup.sh
dotnet build tests/Tests.vbproj
LD_PRELOAD=$PWD/stubs/serialshim.so xvfb-run -a mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" tests/bin/Debug/net48/Tests.dll -parallel none
