#!/usr/bin/env bash
# Builds MT0601B and its tests and runs them, installing and starting what is missing:
# Mono, Xvfb and PostgreSQL from Debian's packages, and the database of stubs/schema.sql.
set -euo pipefail
cd "$(dirname "$0")/.."

need=()
command -v mono >/dev/null || need+=(mono-complete)
command -v xvfb-run >/dev/null || need+=(xvfb xauth)
compgen -G "/usr/lib/postgresql/*/bin/postgres" >/dev/null || need+=(postgresql)
if [ ${#need[@]} -gt 0 ]; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y "${need[@]}"
fi

service postgresql start
if [ -z "$(su postgres -c "psql -qAtc \"SELECT 1 FROM pg_roles WHERE rolname = 'mt0601b'\"")" ]; then
    su postgres -c "psql -qc \"CREATE ROLE mt0601b LOGIN PASSWORD 'mt0601b'\""
    su postgres -c "createdb -O mt0601b mt0601b"
fi
PGPASSWORD=mt0601b PGOPTIONS="-c client_min_messages=warning" psql -q -h localhost -U mt0601b -d mt0601b -v ON_ERROR_STOP=1 -f stubs/schema.sql

dotnet build tests/MT0601B.Tests.vbproj -nologo -v q
MONO_IOMAP=all xvfb-run -a mono tests/bin/Debug/net48/MT0601B.Tests.exe
