# Sourced by .ci/test and start.sh: starts the SQL Server stand-in on 127.0.0.1:1433 with the
# sample database, unless something already listens there, and stops it when the caller exits.
if ! (echo > /dev/tcp/127.0.0.1/1433) 2>/dev/null; then
    STANDIN_DATA=$(mktemp -d)
    mkdir -p .ci/out
    mono stubs/SqlServer/bin/Debug/net48/SqlServerStandIn.exe --data="$STANDIN_DATA" \
        --create=SQLAuditorNorthwind=CYVETOSQLAuditorWindowsUI/src/DatabaseSQLScripts/Samples/SQLAuditorNorthwind.sql \
        > .ci/out/server.log 2>&1 &
    STANDIN_PID=$!
    trap 'kill $STANDIN_PID 2>/dev/null; rm -rf "$STANDIN_DATA"' EXIT
    for i in $(seq 100); do (echo > /dev/tcp/127.0.0.1/1433) 2>/dev/null && break; sleep 0.2; done
fi
