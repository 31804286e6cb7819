#!/usr/bin/env bash
# Starts the stand-in of the SOAP web services (see Program.cs) on 127.0.0.1:$CLOUDSERVICES_PORT
# (default 8090) with its data in $CLOUDSERVICES_DATA (default stubs/CloudServices/data):
# builds it if needed, starts it in the background if the port is free, waits until it listens.
set -e
here="$(cd "$(dirname "$0")" && pwd)"
port="${CLOUDSERVICES_PORT:-8090}"
data="${CLOUDSERVICES_DATA:-$here/data}"
dll="$here/bin/Debug/net10.0/CloudServices.dll"
listening() { (exec 3<>"/dev/tcp/127.0.0.1/$port") 2>/dev/null; }
if listening; then echo "CloudServices: port $port already in use"; exit 0; fi
if [ ! -f "$dll" ] || [ -n "$(find "$here" -maxdepth 1 \( -name '*.cs' -o -name '*.csproj' \) -newer "$dll")" ]; then
  dotnet build "$here/CloudServices.csproj" -nologo -v q >/dev/null
fi
mkdir -p "$data"
# Descriptors 3-9 closed: started under `flock ...` the server would otherwise hold that lock while it runs.
nohup dotnet "$dll" --port "$port" --data "$data" >"$data/cloudservices.log" 2>&1 3>&- 4>&- 5>&- 6>&- 7>&- 8>&- 9>&- &
for i in $(seq 1 60); do
  if listening; then echo "CloudServices: listening on http://127.0.0.1:$port/"; exit 0; fi
  sleep 0.5
done
echo "CloudServices: did not start, see $data/cloudservices.log" >&2; exit 1
