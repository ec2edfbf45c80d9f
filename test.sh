#!/bin/bash
# Builds every project, then runs every test assembly under Mono.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build ICDAS.slnx
export MONO_IOMAP=all
mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe" \
    */tests/bin/Debug/*.Tests.dll -noshadow
