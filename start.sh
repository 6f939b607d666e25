#!/bin/bash
# Builds the program, starts the SQL Server stand-in with the sample database (unless one
# already listens on 127.0.0.1:1433) and runs the program under an X display:
#   bash start.sh ["connection string of the database to audit"]
set -uo pipefail
cd "$(dirname "$0")"
dotnet build SQLAuditor.slnx -nologo -v q > /dev/null || exit 1
source stubs/SqlServer/start-standin.sh
export MONO_IOMAP=all
xvfb-run -a mono CYVETOSQLAuditorWindowsUI/src/bin/Debug/net48/CYVETO.SQLAuditor.WindowsUI.exe "$@"
