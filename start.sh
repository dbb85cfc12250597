#!/usr/bin/env bash
# Builds the program and starts it with the stand-ins, from the data folder.
set -e
cd "$(dirname "$0")"
dotnet build App.slnx -v q -nologo -clp:ErrorsOnly
cd data
exec bash ../stubs/run-with-stubs mono ../src/bin/Debug/net48/App.exe
