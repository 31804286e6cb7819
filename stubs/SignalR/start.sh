#!/usr/bin/env bash
# Starts the SignalR hub stand-in (see Program.cs) on http://localhost:${SIGNALR_PORT:-8080}/ unless
# something already listens there: builds it if needed, starts it under Mono in the background.
set -e
here="$(cd "$(dirname "$0")" && pwd)"
port="${SIGNALR_PORT:-8080}"
exe="$here/bin/SignalRHub.exe"
listening() { (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null; }
if listening; then echo "SignalR hub: port $port already in use"; exit 0; fi
if [ ! -f "$exe" ] || [ -n "$(find "$here" -maxdepth 1 \( -name '*.cs' -o -name '*.csproj' \) -newer "$exe")" ]; then
  dotnet build "$here/SignalRHub.csproj" -nologo -v q >/dev/null
fi
nohup mono "$exe" "http://localhost:$port/" >"$here/bin/hub.log" 2>&1 &
for i in $(seq 1 60); do
  if listening; then echo "SignalR hub: listening on http://localhost:$port/"; exit 0; fi
  sleep 0.5
done
echo "SignalR hub: did not start, see $here/bin/hub.log" >&2; exit 1
