#!/usr/bin/env bash
# Starts the SQL Server stand-in in the background on 127.0.0.1:PORT with a fresh database in DATADIR
# and SCHEMA_SQL (batches separated by GO lines) run on it, waits until it takes connections, and
# prints its PID.  Usage: bash stubs/sqlserver/start.sh PORT DATADIR SCHEMA_SQL
set -uo pipefail
port=$1 data=$2 schema=$3
here=$(cd "$(dirname "$0")" && pwd)
dll="$here/bin/Debug/net10.0/sqlserver.dll"
[ -f "$dll" ] || dotnet build "$here/sqlserver.vbproj" -nologo -v q >&2 || exit 1
mkdir -p "$data"
dotnet "$dll" "$port" "$data" "$schema" >"$data/server.log" 2>&1 </dev/null &
pid=$!
for _ in $(seq 1 600); do
  if ! kill -0 "$pid" 2>/dev/null; then cat "$data/server.log" >&2; exit 1; fi
  if grep -q '^listening' "$data/server.log" 2>/dev/null; then echo "$pid"; exit 0; fi
  sleep 0.1
done
kill "$pid"; cat "$data/server.log" >&2; exit 1
