#!/usr/bin/env bash
# Serves one request to the example site and prints the answer (build first: dotnet build DaltaRia.slnx).
#     bash example/request.sh PAGE [QUERY]
set -euo pipefail
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
export MONO_EVENTLOG_TYPE="${MONO_EVENTLOG_TYPE:-local:$PWD/.eventlog}"
export ARCIMS_IMAGE_DIR="$PWD/example/site/reports"
exec mono example/site/bin/Host.exe "$@"
