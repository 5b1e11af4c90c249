#!/usr/bin/env bash
# Builds both parts, their tests and the stand-ins in stubs/ (Debug, into each project's bin/Debug/net48),
# and libcoredll.so beside StockWatch.exe and its tests.
set -euo pipefail
cd "$(dirname "$0")"
for project in 002_StockWatch/tests/StockWatch.Tests.vbproj 001_CustomInstaller/tests/CustomInstaller.Tests.csproj \
    stubs/QuoteServer/QuoteServer.vbproj stubs/CEAppMgr/CEAppMgr.csproj; do
    dotnet build -nologo -v q "$project"
done
for dir in 002_StockWatch/src/bin/Debug/net48 002_StockWatch/tests/bin/Debug/net48; do
    gcc -shared -fPIC -o "$dir/libcoredll.so" stubs/coredll/coredll.c
done
