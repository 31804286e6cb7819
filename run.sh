#!/bin/bash
# Start: bash run.sh SCRIPT "?Name=Value?Name2=Value2"
# Builds once, starts the stand-ins that are not running, registers the built scripts in
# formatosdelta and runs the host (under Xvfb where there is no display).
set -e
root="$(cd "$(dirname "$0")" && pwd)"
cd "$root"
[ -f out/host.exe ] || dotnet build SQLCloud.sln -v q -nologo
bash stubs/SqlServer/start.sh >/dev/null
bash stubs/SqlServer/start.sh 53100 >/dev/null   # the server that 143 names itself (TCP:localhost,53100)
bash stubs/azurite.sh >/dev/null
bash stubs/CloudServices/start.sh >/dev/null
bash stubs/SignalR/start.sh >/dev/null
export PATH="$root/stubs/vbnc:$PATH" MONO_IOMAP=all LANG=es_MX.UTF-8
mono db/register/bin/register.exe "$root" >/dev/null
cd out
if [ -z "$DISPLAY" ]; then exec xvfb-run -a mono host.exe "$@"; else exec mono host.exe "$@"; fi
