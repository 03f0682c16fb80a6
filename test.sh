#!/bin/bash
# Builds the whole solution and runs every test (under Mono; xvfb-run gives the forms a display).
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
xvfb-run -a -s "-screen 0 1280x1024x24" dotnet test ArtifactTrac2023.slnx "$@"
