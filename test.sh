#!/usr/bin/env bash
# Builds DorviRio with its stand-ins and runs all the tests under Xvfb (results in TestResult.xml).
set -e
cd "$(dirname "$0")"
dotnet build DorviRio.sln -nologo -v q
packages=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')
export MONO_IOMAP=all
xvfb-run -a -s "-screen 0 1600x1000x24" bash -c "matchbox-window-manager >/dev/null 2>&1 & sleep 1; mono '$packages/nunit.consolerunner/3.16.3/tools/nunit3-console.exe' tests/DorviRio.Tests/bin/Debug/net48/DorviRio.Tests.dll --result=TestResult.xml --timeout=120000"
