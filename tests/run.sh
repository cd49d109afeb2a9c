#!/usr/bin/env bash
# Builds the library, the SQL Server stand-in and the tests, starts the stand-in, and runs every
# test under Xvfb. The last line is "N passed, N failed"; the exit code is non-zero on a failure.
set -euo pipefail
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
dotnet build stubs/SqlServerStandIn -c Release -nologo -v q
dotnet build tests/CapturaCalificaciones.Tests -c Release -nologo -v q
# CALIF_PUERTO runs the stand-in (and points the tests) at another port, e.g. for two runs at once.
puerto=${CALIF_PUERTO:-1433}
export CALIF_PUERTO=$puerto
log=/tmp/standin-$puerto.log
mono stubs/SqlServerStandIn/bin/Release/net48/SqlServerStandIn.exe "$puerto" "/tmp/calificaciones-pruebas-$puerto.db" > "$log" 2>&1 &
standin=$!
trap 'kill $standin 2>/dev/null || true' EXIT
for i in $(seq 1 100); do grep -q listening "$log" && break; sleep 0.2; done
grep -q listening "$log" || { cat "$log"; exit 1; }
xvfb-run -a -s "-screen 0 1280x1024x24" timeout 1200 mono tests/CapturaCalificaciones.Tests/bin/Release/net48/CapturaCalificaciones.Tests.exe "$@"
