#!/bin/bash
# Starts the program linked to the PIL-Box stand-in through a pty pair in run/, where COM4 is the
# program's end. Frames typed here go round the loop; Ctrl-D ends all.
set -e
cd "$(dirname "$0")"
. stubs/setup.sh
dotnet build src/WindowsApplication1.vbproj
dotnet build stubs/PilBox/PilBox.vbproj
mkdir -p run
cd run
trap 'kill $(jobs -p) 2> /dev/null' EXIT
socat pty,raw,echo=0,link=COM4 pty,raw,echo=0,link=PILBOX &
while [ ! -e COM4 ] || [ ! -e PILBOX ]; do sleep 0.1; done
if [ -z "$DISPLAY" ]; then
    Xvfb :99 -screen 0 800x600x24 &
    export DISPLAY=:99
fi
LD_PRELOAD=$PWD/../stubs/serialshim.so mono ../src/bin/Debug/net48/WindowsApplication1.exe &
mono ../stubs/PilBox/bin/Debug/net48/PilBox.exe PILBOX
