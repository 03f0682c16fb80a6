#!/bin/bash
# Builds the whole solution and runs every test under Mono. Without a display, a private Xvfb
# gives the forms one.
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
if [ -z "${DISPLAY:-}" ]; then
    # Xvfb picks a free display itself and writes its number to the file.
    rm -f /tmp/xvfb-test.display
    Xvfb -displayfd 3 -screen 0 1280x1024x24 -nolisten tcp 3> /tmp/xvfb-test.display 2> /tmp/xvfb-test.log &
    XVFB=$!
    trap 'kill $XVFB 2>/dev/null; wait $XVFB 2>/dev/null || true' EXIT
    for _ in $(seq 100); do [ -s /tmp/xvfb-test.display ] && break; sleep 0.1; done
    export DISPLAY=":$(head -1 /tmp/xvfb-test.display)"
fi
dotnet build ArtifactTrac2023.slnx
# The tests set the settings they use; settings a run before saved are not kept.
rm -rf "$HOME/.local/share/Mono development team/ArtifactTrac2023.Tests_"*
# Mono cannot open the desk reader's pseudo-terminal as a serial port without the ptyshim.
export LD_PRELOAD="$PWD/002_ArtifactTrac2023/src/bin/Debug/net48/libptyshim.so"
dotnet test ArtifactTrac2023.slnx --no-build --blame-hang-timeout 10m "$@"
