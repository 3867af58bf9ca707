#!/usr/bin/env bash
# Builds every part, starts the stand-ins, runs all tests under Mono and Xvfb, stops the stand-ins.
cd "$(dirname "$0")/.."
dotnet build OnlineSzamla.sln -v q -nologo || exit 1
stubs/start.sh || exit 1
runner=${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
MONO_IOMAP=all xvfb-run -a mono "$runner" tests/OnlineSzamla.Tests/bin/Debug/net48/OnlineSzamla.Tests.dll \
  tests/OnlineSzamlaUI.Tests/bin/Debug/net48/OnlineSzamlaUI.Tests.dll
rc=$?
stubs/start.sh stop
exit $rc
