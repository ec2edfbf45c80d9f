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
# Each test assembly runs in a process of its own, in the runner's first domain, with the assembly's
# settings (the runner beside it, named by them): Mono can hang unloading a test domain.
RUNNER=${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net472
status=0
for dll in */tests/bin/Debug/*.Tests.dll; do
    dir=$(dirname "$dll")
    cp "$RUNNER"/xunit.console.exe "$RUNNER"/xunit.runner.*.dll "$dir"/
    if [ -f "$dll.config" ]; then cp "$dll.config" "$dir/xunit.console.exe.config"; else cp "$RUNNER/xunit.console.exe.config" "$dir"/; fi
    LD_PRELOAD=$PWD/stubs/ptymodem/ptymodem.so xvfb-run -a mono "$dir/xunit.console.exe" "$dll" -noappdomain || status=1
done
exit $status
