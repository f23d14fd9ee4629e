#!/bin/bash
# Builds the program and starts it from its own folder, with the stand-ins from stubs/.
set -e
cd "$(dirname "$0")"
dotnet build src/ObtaRia.vbproj -nologo -v q
cd src/bin/Debug/net48
MONO_IOMAP=all mono ObtaRia.exe
