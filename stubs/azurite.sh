#!/usr/bin/env bash
# Stand-in for Azure Table, Blob and Queue storage: the azurite npm package on 127.0.0.1
# (blob 10000, queue 10001, table 10002), reached with "UseDevelopmentStorage=true".
# Installs azurite into stubs/azurite/ if missing, starts it in the background if port 10000
# is free, and waits until the blob and table ports listen. Data: $AZURITE_DATA or stubs/azurite/data.
set -e
here="$(cd "$(dirname "$0")" && pwd)/azurite"
data="${AZURITE_DATA:-$here/data}"
listening() { (exec 3<>"/dev/tcp/127.0.0.1/$1") 2>/dev/null; }
if listening 10000; then echo "azurite: already listening"; exit 0; fi
mkdir -p "$here" "$data"
if [ ! -x "$here/node_modules/.bin/azurite" ]; then
  npm install --no-save --no-audit --no-fund --prefix "$here" azurite@3.37.0 >"$data/npm-install.log" 2>&1
fi
# azurite-nocontent.js: its answers without content leave 50 ms late (see that file).
NODE_OPTIONS="--require $here/../azurite-nocontent.js" nohup "$here/node_modules/.bin/azurite" --silent --skipApiVersionCheck --loose --location "$data" \
  --blobHost 127.0.0.1 --tableHost 127.0.0.1 --queueHost 127.0.0.1 >"$data/azurite.log" 2>&1 &
for i in $(seq 1 60); do
  if listening 10000 && listening 10002; then echo "azurite: listening on 10000/10002"; exit 0; fi
  sleep 1
done
echo "azurite: did not start, see $data/azurite.log" >&2; exit 1
