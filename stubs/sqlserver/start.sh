#!/usr/bin/env bash
# Starts the SQL Server stand-in in the background on 127.0.0.1:PORT with its database in DATADIR, waits
# until it takes connections, and prints its PID. Given SCHEMA_SQL (batches separated by GO lines), the
# database starts fresh with it run on it; without, the database already in DATADIR is kept.
# Usage: bash stubs/sqlserver/start.sh PORT DATADIR [SCHEMA_SQL]
set -uo pipefail
port=$1 data=$2
here=$(cd "$(dirname "$0")" && pwd)
dll="$here/bin/Debug/net10.0/sqlserver.dll"
[ -f "$dll" ] || dotnet build "$here/sqlserver.vbproj" -nologo -v q >&2 || exit 1
mkdir -p "$data"
dotnet "$dll" "$port" "$data" ${3:+"$3"} >"$data/server.log" 2>&1 </dev/null &
pid=$!
for _ in $(seq 1 600); do
  if ! kill -0 "$pid" 2>/dev/null; then cat "$data/server.log" >&2; exit 1; fi
  if grep -q '^listening' "$data/server.log" 2>/dev/null; then echo "$pid"; exit 0; fi
  sleep 0.1
done
kill "$pid"; cat "$data/server.log" >&2; exit 1
