#!/bin/bash
# Starts Artifact Trac 2023 under Mono with what it needs: the ODBC data source CollectionDB32 on
# a SQLite database made from the shipped schema, the logical reader ports mapped to the simulated
# readers in stubs/, and a working folder where the program's relative paths resolve. Everything
# the run writes stays in run/ (or $RUN_DIR). Arguments go to the program (e.g. -DEBUG).
set -euo pipefail
ROOT="$(cd "$(dirname "$0")" && pwd)"
RUN="${RUN_DIR:-$ROOT/run}"
APP="$ROOT/002_ArtifactTrac2023/src/bin/Debug/net48"

[ -f "$APP/ArtifactTrac2023.exe" ] || dotnet build "$ROOT/ArtifactTrac2023.slnx"

# The working folder is run/work/app: the program plays Good.wav there, ../accepted.wav and
# ../../Sounds/*.pcm above it. HOME is run/home, so the settings and the default saved-file
# folder (beside HOME) stay in run/.
mkdir -p "$RUN/home" "$RUN/work/app" "$RUN/Sounds"

if [ ! -f "$RUN/collection.db" ]; then
    sqlite3 "$RUN/collection.db" < "$ROOT/002_ArtifactTrac2023/src/Database/CollectionDB.sql"
fi
cat > "$RUN/odbc.ini" <<INI
[CollectionDB32]
Driver=SQLite3
Database=$RUN/collection.db
Timeout=3000
INI

export ODBCINI="$RUN/odbc.ini"
export MONO_IOMAP=all
export HOME="$RUN/home"
# The handheld reader's logical port (HFLFCOMPort, COM6) and where its simulator listens.
export OBLEMEX_READER_PORTS="${OBLEMEX_READER_PORTS:-COM6=127.0.0.1:47006}"
# The Windows Mobile handheld for File sync: present while this folder exists.
export HANDHELD_DEVICE_DIR="${HANDHELD_DEVICE_DIR:-$RUN/handheld}"

cd "$RUN/work/app"
if [ -n "${DISPLAY:-}" ]; then
    exec mono "$APP/ArtifactTrac2023.exe" "$@"
else
    exec xvfb-run -a -s "-screen 0 1280x1024x24" mono "$APP/ArtifactTrac2023.exe" "$@"
fi
