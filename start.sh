#!/bin/bash
# Builds the program and its stand-ins and starts the program from its own folder, in a network
# namespace of its own in which this machine's name resolves to 127.0.0.1 alone, with the SQL
# Server stand-in (default instance) running and the download server stand-in as HTTP proxy.
# The stand-ins, and an instance that Installeer MS SQL started, stop when the program ends.
set -e
cd "$(dirname "$0")"
for project in src/ObtaRia stubs/SqlServer/SqlServer stubs/DownloadServer/DownloadServer stubs/SqlExpressPackage/SqlExpressPackage; do
    dotnet build $project.vbproj -nologo -v q
done
export STUBS="$PWD/stubs" PROGRAM_DIR="$PWD/src/bin/Debug/net48" DOWNLOADS="$PWD/src/bin/Debug/downloads"
cd "$PROGRAM_DIR"
exec unshare -n bash -c '
ip link set lo up
. "$STUBS/downloads.sh"
mono "$STUBS/SqlServer/bin/Debug/net48/SqlServer.exe" MSSQLSERVER YOUR_SA_PASSWORD &
trap "trap \"\" TERM;kill 0" EXIT HUP INT TERM
sleep 2
MONO_IOMAP=all mono ObtaRia.exe'
