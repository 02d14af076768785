#!/usr/bin/env bash
# Installs what the build and the tests need, builds everything, installs the drive server
# stand-in and runs all tests under Xvfb.
set -euo pipefail
cd "$(dirname "$0")"
missing=
for tool in mono mkbundle xvfb-run xdotool cc make; do
    command -v "$tool" >/dev/null || missing=yes
done
if [ -n "$missing" ]; then
    apt-get update -q
    DEBIAN_FRONTEND=noninteractive apt-get install -y -q mono-complete xvfb xauth xdotool gcc make
fi
dotnet build ClientModel.slnx
export MONO_IOMAP=all
stubs/DriveServer/bin/Debug/net48/DriveServer --install
xvfb-run -a -s "-screen 0 1280x1024x24" dotnet test ClientModel.slnx --no-build
