#!/usr/bin/env bash
# Starts one program (5: FFTADJ5, 8: FFTADJ8) against the sensor stand-in, from the build that the
# README's test command makes: bash stubs/start.sh 5|8 [FREQ:AMPLITUDE ...]
# Settings: PORT (the pty's link, /dev/ttyUSB0), MEMORY (the memory file), PIN4 (the Pin4 switch file).
set -eu
here=$(cd "$(dirname "$0")" && pwd)
exe=$(ls "$here"/../00?_FFTADJ$1/src/bin/Debug/net48/FFTADJ$1.exe)
shift
log=$(mktemp)
socat PTY,link="${PORT:-/dev/ttyUSB0}",raw,echo=0 EXEC:"mono $here/sensor/bin/Debug/net48/Sensor.exe \
${MEMORY:-$HOME/.sensor-memory} ${PIN4:-$HOME/.sensor-pin4} ${*//:/\\:}" 2>"$log" &
sensor=$!
trap 'kill $sensor 2>/dev/null; rm -f "$log"' EXIT
until grep -q ready "$log"; do sleep 0.1; done
LD_LIBRARY_PATH="$here" LD_PRELOAD="$here/libptycom.so" mono "$exe"
