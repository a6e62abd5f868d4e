#!/usr/bin/env bash
# Builds the program, its stubs and tests, then runs the tests under Mono inside xvfb-run.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build tests/SolviRa.Tests.vbproj -nologo -v q -clp:ErrorsOnly
runner=$(find "$(dotnet nuget locals global-packages -l | sed 's/^[^:]*: //')" -path '*xunit.runner.console/2.9.3/tools/net48/xunit.console.exe' | head -1)
MONO_IOMAP=all xvfb-run -a mono "$runner" tests/bin/Debug/net48/SolviRa.Tests.dll -parallel none -noshadow "$@"
