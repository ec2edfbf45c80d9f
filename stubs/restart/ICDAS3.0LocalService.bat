#!/bin/bash
# Stands in for the Windows service manager's restart of the local service (001), which 001 starts
# as this batch file from its folder (LSR requests). Copied into 001's build folder, it stops the running
# service and starts it again as run.sh does (its process id in $ICDAS_RUN/local.pid).
exec bash "$(dirname "$0")/../../../../run.sh" restart local
