#!/usr/bin/env bash
# Builds every part (through the test project, which references them) and runs the tests.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build tests/Tests.vbproj
packages=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')
xvfb-run -a mono "$packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe" tests/bin/Debug/net48/Tests.dll -noshadow
