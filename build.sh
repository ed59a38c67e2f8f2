#!/usr/bin/env bash
# Builds the native stand-ins (stubs/native) and every project of the solution into bin/.
# "./build.sh test" then runs every test under Mono with Xvfb.
set -e
cd "$(dirname "$0")"
export MONO_IOMAP=all
cmake -S stubs/native -B obj/native -DOUTPUT_DIR="$PWD/bin" > /dev/null
cmake --build obj/native
dotnet build Biometric.sln
if [ "$1" = test ]; then
  xvfb-run -a dotnet test Biometric.sln --no-build
fi
