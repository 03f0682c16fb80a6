#!/bin/bash
# Builds the whole solution and runs every test under Mono. Without a display, a private Xvfb
# gives the forms one.
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
if [ -z "${DISPLAY:-}" ]; then
    N=90
    while [ -e "/tmp/.X$N-lock" ] || [ -e "/tmp/.X11-unix/X$N" ]; do N=$((N + 1)); done
    Xvfb ":$N" -screen 0 1280x1024x24 -nolisten tcp > /tmp/xvfb-test.log 2>&1 &
    XVFB=$!
    trap 'kill $XVFB 2>/dev/null || true' EXIT
    export DISPLAY=":$N"
    for _ in $(seq 50); do [ -e "/tmp/.X11-unix/X$N" ] && break; sleep 0.1; done
fi
dotnet build ArtifactTrac2023.slnx
# Mono cannot open the desk reader's pseudo-terminal as a serial port without the ptyshim.
export LD_PRELOAD="$PWD/002_ArtifactTrac2023/src/bin/Debug/net48/libptyshim.so"
dotnet test ArtifactTrac2023.slnx --no-build --blame-hang-timeout 10m "$@"
