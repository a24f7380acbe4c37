#!/usr/bin/env bash
# Builds every project and runs all tests (the README's test command).
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
export MONO_EVENTLOG_TYPE="${MONO_EVENTLOG_TYPE:-local:$PWD/.eventlog}"
dotnet test DaltaRia.slnx
