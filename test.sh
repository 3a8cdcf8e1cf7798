#!/bin/sh
# Builds the site and its tests, (re)starts the site with start.sh and runs the tests
# (run setup.sh once before). Exits non-zero when a test fails.
set -e
cd "$(dirname "$0")"
./start.sh
dotnet build tests/VisitorManagementSystem.Tests.vbproj -nologo -v q
mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
  tests/bin/Debug/net48/VisitorManagementSystem.Tests.dll
