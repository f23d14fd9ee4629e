#!/bin/bash
# Builds the program and its stand-ins and starts the program from its own folder, with the SQL
# Server stand-in (default instance) running, in a network namespace of its own in which this
# machine's name resolves to 127.0.0.1 alone. The stand-ins stop when the program ends.
set -e
cd "$(dirname "$0")"
dotnet build src/ObtaRia.vbproj -nologo -v q
dotnet build stubs/SqlServer/SqlServer.vbproj -nologo -v q
export SQLSERVER_EXE="$PWD/stubs/SqlServer/bin/Debug/net48/SqlServer.exe"
cd src/bin/Debug/net48
exec unshare -n bash -c '
ip link set lo up
mono "$SQLSERVER_EXE" MSSQLSERVER YOUR_SA_PASSWORD & sql=$!
trap "kill $sql" EXIT HUP INT TERM
sleep 2
MONO_IOMAP=all mono ObtaRia.exe'
