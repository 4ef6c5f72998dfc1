#!/usr/bin/env bash
# Builds the updater, its tests and the coredll.dll stand-in, then runs the tests under Mono and Xvfb.
set -e
cd "$(dirname "$0")"
dotnet build -nologo -v q
gcc -shared -fPIC -o bin/Debug/net48/libcoredll.so ../stubs/coredll.c
runner=${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
MONO_IOMAP=all xvfb-run -a -s "-screen 0 480x640x24" mono "$runner" bin/Debug/net48/AlroVik.Tests.dll -noshadow -parallel none
