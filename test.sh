#!/usr/bin/env bash
# Builds every project, starts the SQL Server stand-in with the theme schema, runs all tests and
# stops the stand-in (the README's test command).
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
export MONO_EVENTLOG_TYPE="${MONO_EVENTLOG_TYPE:-local:$PWD/.eventlog}"
export SQLSERVER_STANDIN_PORT="${SQLSERVER_STANDIN_PORT:-14330}"
dotnet build DaltaRia.slnx
dotnet stubs/SqlServer/bin/Debug/net10.0/SqlServerStandIn.dll 001_DaltaRiaFrameworkCommon/src/Data/ThemeSchema.sql &
standin=$!
trap 'kill $standin' EXIT
until (echo > "/dev/tcp/127.0.0.1/$SQLSERVER_STANDIN_PORT") 2>/dev/null; do kill -0 $standin; sleep 0.2; done
dotnet test DaltaRia.slnx --no-build
