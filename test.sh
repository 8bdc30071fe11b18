#!/usr/bin/env bash
# Construye todos los proyectos y ejecuta las pruebas. Mientras tanto levanta el servicio con
# start.sh (PostgreSQL, esquema, stand-ins), salvo que ya esté sirviendo.
set -uo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all LD_LIBRARY_PATH="$PWD/stubs/native/bin${LD_LIBRARY_PATH:+:$LD_LIBRARY_PATH}"
STUB="http://127.0.0.1:${PORT:-8080}/ADirectory/ADirectory.asmx"
LOG=/tmp/wsmmmonitoreo-test.log
if ! curl -sf -m 60 -o /dev/null "$STUB"; then
  bash start.sh > /tmp/wsmmmonitoreo-start.log 2>&1 &
  SERVIDOR=$!
  trap 'kill $SERVIDOR 2>/dev/null' EXIT
  until curl -sf -m 60 -o /dev/null "$STUB"; do
    kill -0 $SERVIDOR 2>/dev/null || { cat /tmp/wsmmmonitoreo-start.log; exit 1; }
    sleep 2
  done
fi
dotnet test tests/wsmmmonitoreo.Tests 2>&1 | tee "$LOG"
ESTADO=$?
sed -n 's/.*Failed: *\([0-9]*\), Passed: *\([0-9]*\),.*/\2 passed, \1 failed/p' "$LOG"
exit $ESTADO
