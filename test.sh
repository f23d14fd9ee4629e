#!/bin/bash
# Builds the program, its stand-ins and the tests, then runs the tests under Xvfb, in a network
# namespace of their own in which this machine's name resolves to 127.0.0.1 alone.
set -e
cd "$(dirname "$0")"
dotnet build tests/ObtaRia.Tests.vbproj -nologo -v q
cd tests/bin/Debug/net48
exec unshare -n bash -c 'ip link set lo up && MONO_IOMAP=all xvfb-run -a mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe" ObtaRia.Tests.dll -noshadow'
