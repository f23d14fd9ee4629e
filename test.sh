#!/bin/bash
# Builds the program, its stand-ins and the tests, then runs the tests under Xvfb, in a network
# namespace of their own in which this machine's name resolves to 127.0.0.1 alone, with the
# download server stand-in as HTTP proxy. The tests start the SQL Server stand-in themselves.
set -e
cd "$(dirname "$0")"
dotnet build tests/ObtaRia.Tests.vbproj -nologo -v q
export STUBS="$PWD/stubs" PROGRAM_DIR="$PWD/tests/bin/Debug/net48" DOWNLOADS="$PWD/tests/bin/Debug/net48/downloads"
cd "$PROGRAM_DIR"
# The runner starts from this folder, so that Application.StartupPath is the program's folder.
cp "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net472/xunit.{console.exe,console.exe.config,runner.*.dll} .
exec unshare -n bash -c '
ip link set lo up
. "$STUBS/downloads.sh"
trap "kill $!" EXIT
MONO_IOMAP=all xvfb-run -a mono xunit.console.exe ObtaRia.Tests.dll -noshadow'
