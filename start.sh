#!/bin/bash
# Starts Artifact Trac 2023 under Mono with what it needs: the ODBC data source CollectionDB32 on
# a SQLite database made from the shipped schema, the logical reader ports mapped to the simulated
# readers in stubs/, and a working folder where the program's relative paths resolve. Everything
# the run writes stays in run/ (or $RUN_DIR). Arguments go to the program (e.g. -DEBUG).
set -euo pipefail
ROOT="$(cd "$(dirname "$0")" && pwd)"
RUN="${RUN_DIR:-$ROOT/run}"
APP="$ROOT/002_ArtifactTrac2023/src/bin/Debug/net48"

SIM="$ROOT/stubs/ReaderSimulator/bin/Debug/net48/ReaderSimulator.exe"
[ -f "$APP/ArtifactTrac2023.exe" ] && [ -f "$SIM" ] || dotnet build "$ROOT/ArtifactTrac2023.slnx"

# The working folder is run/work/app: the program plays Good.wav there, ../accepted.wav and
# ../../Sounds/*.pcm above it. HOME is run/home, so the settings and the default saved-file
# folder (beside HOME, made here) stay in run/.
mkdir -p "$RUN/home" "$RUN/work/app" "$RUN/Sounds" "$RUN/EXAMPLE/EXAMPLE.db"
SOUNDS="$ROOT/002_ArtifactTrac2023/src/Sounds"
cp "$SOUNDS"/Good.wav "$SOUNDS"/Bad.wav "$RUN/work/app/"
cp "$SOUNDS"/accepted.wav "$SOUNDS"/denied.wav "$RUN/work/"
cp "$SOUNDS"/*.pcm "$SOUNDS"/icaSuccess.wav "$SOUNDS"/errorBell.wav "$SOUNDS"/SuccessfulTagRead.wav "$RUN/Sounds/"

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

# The simulated readers (stubs/ReaderSimulator): type commands to them by writing lines to
# run/reader.ctl, e.g.  echo "put E004015000A1B2C3 1990.12|VAULT 3|01/15/2024|Gallery|Sunset|J. Doe|12345" > run/reader.ctl
# Their log is run/reader.log.
# The desk reader sits at the far end of a pseudo-terminal pair whose other end is linked as COM4
# (COMPort) in the working folder, where Mono opens a bare COM4.
rm -f "$RUN/reader.ctl"; mkfifo "$RUN/reader.ctl"
socat pty,raw,echo=0,link="$RUN/work/app/COM4" pty,raw,echo=0,link="$RUN/desk-reader" &
SOCAT_PID=$!
for _ in $(seq 50); do [ -e "$RUN/desk-reader" ] && break; sleep 0.1; done
mono "$SIM" --ascii 47006 --etag4 "$RUN/desk-reader" --control "$RUN/reader.ctl" > "$RUN/reader.log" 2>&1 &
SIM_PID=$!
trap 'kill $SIM_PID $SOCAT_PID 2>/dev/null || true' EXIT
# Mono cannot open a pseudo-terminal as a serial port without this (stubs/ptyshim).
export LD_PRELOAD="$APP/libptyshim.so"

cd "$RUN/work/app"
if [ -n "${DISPLAY:-}" ]; then
    mono "$APP/ArtifactTrac2023.exe" "$@"
else
    xvfb-run -a -s "-screen 0 1280x1024x24" mono "$APP/ArtifactTrac2023.exe" "$@"
fi
