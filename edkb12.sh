#!/usr/bin/env bash
# ./edkb12.sh test   builds everything and runs all tests
# ./edkb12.sh start  starts PostgreSQL, the SQL Server stand-in and the service
set -euo pipefail
cd "$(dirname "$0")"
PGBIN=/usr/lib/postgresql/15/bin
PGDIR=${EDKB12_PGDIR:-/tmp/edkb12-pg}
PGPORT=55432
TDSPORT=14330
export MONO_IOMAP=all
export MONO_EVENTLOG_TYPE=local:${EDKB12_EVENTLOG:-/tmp/edkb12-eventlog}

as_postgres() { if [ "$(id -u)" = 0 ]; then su postgres -c "$1"; else sh -c "$1"; fi; }
psql_pg() { psql -h 127.0.0.1 -p $PGPORT -U postgres -v ON_ERROR_STOP=1 -q "$@"; }

build() {
    dotnet build -c Release stubs/SqlServer/SqlServer.vbproj -nologo -v q
    dotnet build tests/EDKB12WS.Tests.vbproj -nologo -v q
}

# $1 = fresh: drop and recreate both databases from the schema
start_backend() {
    if ! $PGBIN/pg_isready -q -h 127.0.0.1 -p $PGPORT; then
        if [ ! -f "$PGDIR/data/PG_VERSION" ]; then
            mkdir -p "$PGDIR" && chown postgres "$PGDIR" 2>/dev/null || true
            as_postgres "$PGBIN/initdb -D $PGDIR/data -A trust -U postgres" >/dev/null
        fi
        as_postgres "$PGBIN/pg_ctl -D $PGDIR/data -l $PGDIR/log -w -o '-p $PGPORT -k $PGDIR -c listen_addresses=127.0.0.1' start" >/dev/null
    fi
    for db in edoka:src/sql/edoka.sql edoka_journale:src/sql/journale.sql; do
        [ "${1:-}" = fresh ] && psql_pg -d postgres -c "DROP DATABASE IF EXISTS ${db%%:*} WITH (FORCE)"
        if [ -z "$(psql_pg -d postgres -tAc "SELECT 1 FROM pg_database WHERE datname = '${db%%:*}'")" ]; then
            psql_pg -d postgres -c "CREATE DATABASE ${db%%:*}"
            psql_pg -d "${db%%:*}" -f "${db#*:}"
        fi
    done
    if ! (exec 3<>/dev/tcp/127.0.0.1/$TDSPORT) 2>/dev/null; then
        nohup dotnet stubs/SqlServer/bin/Release/net10.0/SqlServer.dll $TDSPORT \
            "Host=127.0.0.1;Port=$PGPORT;Username=postgres" >/tmp/edkb12-sqlserver.log 2>&1 &
        for _ in $(seq 100); do
            (exec 3<>/dev/tcp/127.0.0.1/$TDSPORT) 2>/dev/null && break
            sleep 0.2
        done
    fi
}

case "${1:-}" in
test)
    build
    start_backend fresh
    out=tests/bin/Debug/net48
    pkgs=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
    cp "$pkgs"/xunit.runner.console/2.9.3/tools/net48/* $out/
    set +e
    mono $out/xunit.console.exe $out/EDKB12WS.Tests.dll -noappdomain -parallel none | tee /tmp/edkb12-tests.log
    rc=${PIPESTATUS[0]}
    set -e
    # xunit's summary "Total: 12, Errors: 0, Failed: 0, Skipped: 0" as a plain closing line
    grep -o 'Total: [0-9]*, Errors: [0-9]*, Failed: [0-9]*, Skipped: [0-9]*' /tmp/edkb12-tests.log | tr -dc '0-9 \n' |
        awk '{ printf "xunit: %d passed, %d failed, %d skipped\n", $1 - $2 - $3 - $4, $2 + $3, $4 }'
    exit $rc
    ;;
start)
    dotnet build -c Release stubs/SqlServer/SqlServer.vbproj -nologo -v q
    dotnet build src/EDKB12WS.vbproj -nologo -v q
    start_backend
    mkdir -p /tmp/edkb12ws
    # mono-service stands where the service control manager does: it calls OnStart, and OnStop on SIGTERM
    exec mono-service --debug src/bin/Debug/net48/EDKB12WS.exe
    ;;
*) echo "usage: $0 test|start" >&2; exit 2 ;;
esac
