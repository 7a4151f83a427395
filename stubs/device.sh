#!/bin/sh
# Starts the CAN device stand-in on one end of a pseudo-terminal pair and prints the port name
# that a program opens at the other end. Build first (see README.md); Ctrl-C stops both.
set -e
root="$(cd "$(dirname "$0")/.." && pwd)"
export MONO_CONFIG="$(sh "$root/stubs/mono-config.sh")"
link="${1:-/tmp/canctrlvi}"
mkdir -p "$link"
rm -f "$link/device" "$link/pc"
socat pty,raw,echo=0,link="$link/device" pty,raw,echo=0,link="$link/pc" &
socat=$!
while [ ! -e "$link/device" ] || [ ! -e "$link/pc" ]; do sleep 0.1; done
echo "port for the program: $link/pc"
mono "$root/stubs/CANDevice/bin/Debug/net48/CANDevice.exe" "$link/device" &
device=$!
trap 'kill $device $socat 2>/dev/null' EXIT INT TERM
wait $device
