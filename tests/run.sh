#!/usr/bin/env bash
# Builds the program, the DevExpress stand-in and the tests, then runs every test under Mono
# (under Xvfb when there is no display).
set -euo pipefail
cd "$(dirname "$0")/.."
dotnet build tests/DocAssetExtractor.Tests.vbproj -c Release -nologo -v q
packages=$(dotnet nuget locals global-packages --list | sed 's/^global-packages: //')
runner="${packages%/}/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
run=(mono "$runner" tests/bin/Release/net48/DocAssetExtractor.Tests.dll -noshadow -noappdomain)
if [ -z "${DISPLAY:-}" ]; then
  run=(xvfb-run -a -s "-screen 0 1280x1024x24" "${run[@]}")
fi
"${run[@]}"
