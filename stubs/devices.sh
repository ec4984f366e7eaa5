#!/usr/bin/env bash
# Starts the device stand-ins in the background, each under socat on a pseudo-terminal: the scale
# as /dev/ttyUSB0 and the board as COM2 in the folder given (the folder the host runs in). It
# builds them and modemctl.so (LD_PRELOAD for Mono, see modemctl.c) first.
set -e
here=$(cd "$(dirname "$0")" && pwd)
dir=$(cd "${1:-.}" && pwd)
dotnet build "$here/Devices/Devices.vbproj" -nologo -v q >/dev/null
gcc -shared -fPIC -o "$here/modemctl.so" "$here/modemctl.c" -ldl
exe="$here/Devices/bin/Debug/net48/Devices.exe"
rm -f /dev/ttyUSB0 "$dir/COM2"
socat PTY,link=/dev/ttyUSB0,raw,echo=0 EXEC:"mono $exe scale" >/dev/null 2>&1 &
socat PTY,link="$dir/COM2",raw,echo=0 EXEC:"mono $exe board" >/dev/null 2>&1 &
for link in /dev/ttyUSB0 "$dir/COM2"; do
    until [ -e "$link" ]; do sleep 0.1; done
done
