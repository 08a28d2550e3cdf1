#!/bin/sh
# Stand-in for serial loopback plugs: each port named on the command line (COM1 COM3 ...) becomes a
# socat pty in the current directory that sends back what it receives. Mono's SerialPort opens
# PortName as a path relative to the working directory, so these are looped ports and any other
# COMn is absent. Mono needs modemlines.so (built here) in LD_PRELOAD to open a pty.
# Usage: loopback.sh COM1 COM3   (stops the ports with: kill the printed process ids)
here=$(cd "$(dirname "$0")" && pwd)
[ -f "$here/modemlines.so" ] || gcc -shared -fPIC -o "$here/modemlines.so" "$here/modemlines.c" -ldl
for port in "$@"; do
    socat PTY,link="$port",rawer PIPE >/dev/null 2>&1 &
    echo $!
done
for port in "$@"; do
    while [ ! -e "$port" ]; do sleep 0.1; done
done
