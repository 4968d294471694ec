#!/usr/bin/env bash
# Starts the services, builds the library and its tests, and runs the tests under Mono.
set -euo pipefail
cd "$(dirname "$0")"
bash start-services.sh
dotnet build tests/WELNONO.Tests/WELNONO.Tests.vbproj -c Release -v q -nologo
mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/nunit.consolerunner/3.16.3/tools/nunit3-console.exe" \
  tests/WELNONO.Tests/bin/Release/net48/WELNONO.Tests.dll --noresult |
  awk '{ print } /Test Count:/ { gsub(",", ""); print "tests: " $5 " passed, " $7 " failed" }'
