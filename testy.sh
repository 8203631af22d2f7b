#!/bin/bash
# Buduje całość i uruchamia testy (xunit pod Mono i Xvfb, po polsku, z tymczasowym HOME na rejestr Mono).
set -e
cd "$(dirname "$0")"
dotnet build JKImportVATFalcon.sln -v q -nologo
KONSOLA=$(find ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48 -name xunit.console.exe)
DOM=$(mktemp -d)
trap 'rm -rf "$DOM"' EXIT
cd testy/bin/Debug/net48
HOME=$DOM LANG=pl_PL.UTF-8 timeout 900 xvfb-run -a -s "-screen 0 1024x768x24" mono "$KONSOLA" Testy.dll -noappdomain -parallel none
