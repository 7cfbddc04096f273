#!/usr/bin/env bash
# Builds everything (the parts, stubs and start come in through the test project) and runs the tests
# under Mono in a virtual display; a test that waits on a window fails the run after 15 minutes.
set -e
cd "$(dirname "$0")/.."
dotnet build tests/Tests.vbproj -v q -nologo -clp:ErrorsOnly
export MONO_IOMAP=all
timeout 900 xvfb-run -a -s "-screen 0 1280x800x24" mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net452/xunit.console.exe" \
  tests/bin/Debug/net48/Tests.dll -parallel none -noappdomain "$@"
