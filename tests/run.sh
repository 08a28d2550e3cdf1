#!/bin/sh
# Builds every part, the stand-ins and the tests, then runs all tests under Mono on an Xvfb display
# of its own, and ends with the line "N passed, N failed".
cd "$(dirname "$0")/.." || exit 1
root=$(pwd)
dotnet build -nologo -v q || exit 1
gcc -shared -fPIC -o stubs/serial/modemlines.so stubs/serial/modemlines.c -ldl || exit 1
gcc -shared -fPIC -o stubs/user32/libuser32.so stubs/user32/user32.c || exit 1
display=:$(( $$ % 500 + 100 ))
Xvfb $display -screen 0 2600x1100x24 >/dev/null 2>&1 &
xvfb=$!
sleep 1
out=$(mktemp)
DISPLAY=$display LD_PRELOAD=$root/stubs/serial/modemlines.so LD_LIBRARY_PATH=$root/stubs/user32 MONO_IOMAP=all \
    mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe" \
    tests/bin/Debug/net48/Tests.exe -noshadow | tee "$out"
kill $xvfb
summary=$(sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/\1 \2 \3 \4/p' "$out")
rm -f "$out"
set -- $summary 0 1 0 0
echo "$(( $1 - $2 - $3 - $4 )) passed, $(( $2 + $3 )) failed"
[ "$1" -gt 0 ] && [ "$(( $2 + $3 ))" = 0 ]
