#!/usr/bin/env bash
# Starts LandeVo (012) with the stand-in server: src/LandeVo/run.sh [port=8087]
# (headless: xvfb-run -a src/LandeVo/run.sh). The server (stubs/server/run.sh, data in
# bin/server/data) runs while LandeVo runs, and while the LandeVo that an accepted update restarts
# (through MUUpdate.sh) runs. LandeVo runs in bin/, where it keeps its files and finds IExplore.exe
# (stubs/browser), the browser stand-in that SORWA starts.
cd "$(dirname "$0")/../.."
PORT="${1:-8087}"
stubs/server/run.sh "$PORT" & SERVER=$!
trap 'kill $SERVER' EXIT
sleep 2
echo "Server URL to type at the first start: http://127.0.0.1:$PORT/MUGRemoteServer/MUGRemoteService.asmx"
export FONTCONFIG_FILE="$PWD/src/LandeVo/fonts.conf"
cd bin && MONO_IOMAP=all mono LandeVo.exe
while pgrep -f "MUUpdate.sh|$PWD/LandeVo.exe" > /dev/null; do sleep 1; done
