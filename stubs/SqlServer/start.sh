#!/usr/bin/env bash
# Starts the SQL Server stand-in (TDS on 127.0.0.1, data in SQLite) unless something already listens
# on its port. Settings: SQLSTUB_PORT (1433), SQLSTUB_DATA (./data/sql), SQLSTUB_SCHEMA (db/schema.sql),
# SQLSTUB_LOG=1 logs each SQLite statement. Usage from the repo root: bash stubs/SqlServer/start.sh [port]
set -euo pipefail
here="$(cd "$(dirname "${BASH_SOURCE[0]}")" && pwd)"
port="${1:-${SQLSTUB_PORT:-1433}}"
out="$here/bin/Release"
dll="$out/SqlServerStandIn.dll"

listening() { (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null; }

if listening; then echo "SQL Server stand-in: something already listens on 127.0.0.1:$port"; exit 0; fi

mkdir -p "$here/bin"
if [ ! -f "$dll" ] || [ -n "$(find "$here" -maxdepth 1 \( -name '*.cs' -o -name '*.csproj' \) -newer "$dll")" ]; then
  dotnet build "$here/SqlServer.csproj" -c Release -o "$out" -nologo -v q >"$here/bin/build.log" 2>&1 \
    || { cat "$here/bin/build.log"; echo "SQL Server stand-in: build failed" >&2; exit 1; }
fi

# The server keeps no descriptor of its starter beyond 0-2: started under `flock /tmp/standin.lock ...`
# it would otherwise hold that lock for as long as it runs.
nohup dotnet "$dll" --port "$port" >>"$here/bin/server.log" 2>&1 3>&- 4>&- 5>&- 6>&- 7>&- 8>&- 9>&- &
for _ in $(seq 1 120); do
  if listening; then echo "SQL Server stand-in listening on 127.0.0.1:$port (log: $here/bin/server.log)"; exit 0; fi
  sleep 0.5
done
echo "SQL Server stand-in did not start within 60 s; see $here/bin/server.log" >&2
tail -20 "$here/bin/server.log" >&2 || true
exit 1
