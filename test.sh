#!/bin/bash
# Builds every project, starts a fresh database behind the SQL Server stand-in (stubs/db.sh),
# runs every test assembly under Mono, and stops the database again.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build ICDAS.slnx
export ICDAS_DB_RUN=${ICDAS_DB_RUN:-$(mktemp -d /tmp/icdas-test-db.XXXXXX)}
trap 'bash stubs/db.sh stop' EXIT
bash stubs/db.sh start
make -s -C stubs/ptymodem
export MONO_IOMAP=all
# The local service pumps window messages (Application.DoEvents): it needs a display.
LD_PRELOAD=$PWD/stubs/ptymodem/ptymodem.so xvfb-run -a mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe" \
    */tests/bin/Debug/*.Tests.dll -noshadow
