#!/bin/bash
# Builds the whole solution and runs every test under Mono. Without a display, a private Xvfb
# gives the forms one.
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
if [ -z "${DISPLAY:-}" ]; then
    # Xvfb picks a free display itself and writes its number to the file; the display is used
    # once a client can open it.
    for _ in 1 2 3; do
        rm -f /tmp/xvfb-test.display
        Xvfb -displayfd 3 -screen 0 1280x1024x24 -nolisten tcp 3> /tmp/xvfb-test.display 2> /tmp/xvfb-test.log &
        XVFB=$!
        for _ in $(seq 100); do [ -s /tmp/xvfb-test.display ] && break; sleep 0.1; done
        export DISPLAY=":$(head -1 /tmp/xvfb-test.display)"
        for _ in $(seq 50); do xdpyinfo >/dev/null 2>&1 && break 2; sleep 0.1; done
        kill $XVFB 2>/dev/null || true; wait $XVFB 2>/dev/null || true
    done
    trap 'kill $XVFB 2>/dev/null; wait $XVFB 2>/dev/null || true' EXIT
fi
dotnet build ArtifactTrac2023.slnx
# The tests set the settings they use; settings a run before saved are not kept.
rm -rf "$HOME/.local/share/Mono development team/ArtifactTrac2023.Tests_"*
# Mono cannot open the desk reader's pseudo-terminal as a serial port without the ptyshim.
export LD_PRELOAD="$PWD/002_ArtifactTrac2023/src/bin/Debug/net48/libptyshim.so"
# Mono's settings provider can trip over a concurrent read of machine.config while saving (seen
# about once in four runs); a failed run is therefore run once more before it counts.
dotnet test ArtifactTrac2023.slnx --no-build --blame-hang-timeout 10m "$@" ||
    { echo "Test run failed; running it once more."; dotnet test ArtifactTrac2023.slnx --no-build --blame-hang-timeout 10m "$@"; }
