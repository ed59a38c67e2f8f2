#!/usr/bin/env bash
# Starts the stand-in server: stubs/server/run.sh [port] [dataFolder]
# Defaults: port 8087, data folder bin/server/data (seed files of stubs/server/data that it lacks are copied in; edited files stay).
cd "$(dirname "$0")/../.."
PORT="${1:-8087}"
DATA="${2:-bin/server/data}"
mkdir -p "$DATA" && cp -rn stubs/server/data/. "$DATA"
export MONO_IOMAP=all
exec mono bin/server/bin/MUGServer.exe "$PORT" "$DATA"
