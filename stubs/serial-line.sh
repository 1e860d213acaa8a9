#!/usr/bin/env bash
# Stand-in serial line: a socat pseudo-terminal pair, /dev/ttyUSB90 (the program's side) and
# /dev/ttyUSB91 (the device side), with the LD_PRELOAD helper that lets Mono's SerialPort open a
# pseudo-terminal. Runs the command it is given (under xvfb-run when there is no DISPLAY) and
# stops what it started. With DEVICE set (e.g. DEVICE="record"), the device stand-in
# stubs/Device plays that device family on /dev/ttyUSB91.
# Usage: [DEVICE="FAMILY [IDENTITY]"] stubs/serial-line.sh COMMAND [ARGS...]
set -u
here=$(cd "$(dirname "$0")" && pwd)
lib="$here/bin/libptyioctl.so"
if [ ! -f "$lib" ] || [ "$here/ptyioctl.c" -nt "$lib" ]; then
    mkdir -p "$here/bin"
    gcc -shared -fPIC -O2 -o "$lib" "$here/ptyioctl.c" -ldl || exit 1
fi
socat pty,raw,echo=0,link=/dev/ttyUSB90 pty,raw,echo=0,link=/dev/ttyUSB91 &
socat_pid=$!
trap 'kill $socat_pid 2>/dev/null' EXIT
for _ in $(seq 50); do [ -e /dev/ttyUSB90 ] && [ -e /dev/ttyUSB91 ] && break; sleep 0.1; done
export MONO_IOMAP=all
export LD_PRELOAD="$lib"
if [ -n "${DEVICE:-}" ]; then
    dotnet build -v q "$here/Device/Device.vbproj" >/dev/null || exit 1
    mono "$here/Device/bin/Debug/net48/Device.exe" $DEVICE &
    device_pid=$!
    trap 'kill $device_pid $socat_pid 2>/dev/null' EXIT
fi
if [ -z "${DISPLAY:-}" ]; then
    xvfb-run -a -s "-screen 0 1280x1024x24" "$@"
else
    "$@"
fi
