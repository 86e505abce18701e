#!/bin/bash
# Starts the program here with its stand-ins: the device plugged in (a copy of stubs/device.conf,
# so what the device takes in doesn't change the shipped data) and the update centre listening
# where the program's App.config points. Arguments go to the program (/Install, /AdmInstall).
# Remove the device's data file while the program runs to unplug the device.
set -u
cd "$(dirname "$0")/.." || exit 1
dotnet build -v q -nologo Dalnolix.sln >/dev/null || exit 1
program=DalnolixVibraCHECKAplication/src/bin/Debug/net48/DalnolixVibraCHECKAplication.exe
port=$(sed -n 's/.*key="VckUpdatePort" value="\([0-9]*\)".*/\1/p' "$program.config")
export VCK_DEVICE=${VCK_DEVICE:-/tmp/vck-device.conf}
cp stubs/device.conf "$VCK_DEVICE"
python3 stubs/centre/centre.py stubs/centre/centre.json "$port" >/dev/null &
centre=$!
trap 'kill $centre' EXIT
sleep 1
echo "device: $VCK_DEVICE" >&2
MONO_IOMAP=all mono "$program" "$@"
