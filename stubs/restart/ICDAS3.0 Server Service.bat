#!/bin/bash
# Stands in for the Windows service manager's restart of the server service (002), which 002 starts
# as this batch file from its folder (SSR requests). Copied into 002's build folder, it stops the running
# service and starts it again as run.sh does (its process id in $ICDAS_RUN/server.pid).
exec bash "$(dirname "$0")/../../../../run.sh" restart server
