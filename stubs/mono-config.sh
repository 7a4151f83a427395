#!/bin/sh
# Writes a copy of this machine's Mono config under .mono/ and prints its absolute path, for
# MONO_CONFIG. Mono's SerialPort asks a tty for serial-driver settings that a pseudo-terminal lacks;
# in the copy those two helper calls go to isatty, so that the port opens on a pty.
set -e
dir="$(cd "$(dirname "$0")/.." && pwd)/.mono"
mkdir -p "$dir"
awk '/<dllmap dll="MonoPosixHelper"/ && !done {
  print "<dllmap dll=\"MonoPosixHelper\" target=\"$mono_libdir/libMonoPosixHelper.so\" os=\"!windows\">"
  print "\t<dllentry dll=\"libc.so.6\" name=\"set_attributes\" target=\"isatty\"/>"
  print "\t<dllentry dll=\"libc.so.6\" name=\"set_signal\" target=\"isatty\"/>"
  print "</dllmap>"
  done = 1 }
{ print }' /etc/mono/config > "$dir/config"
echo "$dir/config"
