#!/bin/sh
# Starts one program of this repository as a user runs it, with the stand-ins it needs from stubs/,
# in a new folder of its own (printed first; the stand-ins' files are left there), under Xvfb on a
# screen wide enough for the sample displays side by side. Build first (tests/run.sh or dotnet build).
# Usage: stubs/start.sh ComPortTester | getInfo | DisplayLayoutLoader | DisplaySettingsExample
root=$(cd "$(dirname "$0")/.." && pwd)
bin=bin/Debug/net48
run=$(mktemp -d) && cd "$run" && echo "Running in $run"
[ -f "$root/stubs/user32/libuser32.so" ] || gcc -shared -fPIC -o "$root/stubs/user32/libuser32.so" "$root/stubs/user32/user32.c"
cp "$root/stubs/user32/displays.txt" .
export PATH="$root/stubs/bin:$PATH" LD_LIBRARY_PATH="$root/stubs/user32" MONO_IOMAP=all \
    USER32_DISPLAYS="$run/displays.txt" XDG_DATA_HOME="$run/data" HOST_PROGRAMS_LOG="$run/host-programs.log"
case "$1" in
ComPortTester)
    ports=$("$root/stubs/serial/loopback.sh" COM1 COM3)
    trap 'kill $ports' EXIT INT TERM
    LD_PRELOAD="$root/stubs/serial/modemlines.so" xvfb-run -a mono "$root/001_ComPortTester/src/$bin/ComPortTester.exe" ;;
getInfo)
    python3 "$root/stubs/licenseserver/server.py" 18080 licence.log & server=$!
    sleep 1
    http_proxy=http://127.0.0.1:18080 mono "$root/002_getInfo/src/$bin/getInfo.exe"
    kill $server
    echo "The licence server stand-in received:" && cat licence.log ;;
DisplayLayoutLoader)
    # Mono finds the Launchpad folder by its literal name and, with MONO_IOMAP, starts the program in
    # the path that name maps to; its shell-execute finds Launchpad.exe on the PATH.
    mkdir -p 'C:\Program Files\ObraVia\Launchpad 3' 'C:/Program Files/ObraVia/Launchpad 3'
    cp "$root/stubs/bin/host-program" 'C:\Program Files\ObraVia\Launchpad 3/Launchpad.exe'
    xvfb-run -a -s "-screen 0 2600x1100x24" mono "$root/003_DisplayLayoutLoader/src/$bin/DisplayLayoutLoader.exe" ;;
DisplaySettingsExample)
    xvfb-run -a -s "-screen 0 2600x1100x24" mono "$root/004_DisplaySettings/example/$bin/DisplaySettingsExample.exe" ;;
*)
    echo "Usage: $0 ComPortTester | getInfo | DisplayLayoutLoader | DisplaySettingsExample" >&2; exit 2 ;;
esac
