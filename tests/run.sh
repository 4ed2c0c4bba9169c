#!/usr/bin/env bash
# Builds src, stubs, the host example and the tests, then runs the tests one at a time under Mono
# inside Xvfb.
set -e
cd "$(dirname "$0")/.."
dotnet build example/HostExample.vbproj -nologo -v q
dotnet build tests/MIDETRA.DTM.DeviceDTM.Presentation.Tests.vbproj -nologo -v q
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
xvfb-run -a mono "$packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe" \
	tests/bin/Debug/net48/MIDETRA.DTM.DeviceDTM.Presentation.Tests.dll -parallel none
