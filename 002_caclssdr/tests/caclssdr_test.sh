#!/bin/bash
# Job 17: caclssdr asks first, then makes everything under %SystemDrive%\LANRILOR writable
# for the Users group (through the cacls.exe and attrib.exe stand-ins in stubs/).
# Needs the built caclssdr.exe, Mono, xvfb-run and xdotool.
root=$(cd "$(dirname "$0")/../.." && pwd)
exe=$root/002_caclssdr/src/bin/Debug/net48/caclssdr.exe
drive=$(mktemp -d)
mkdir -p "$drive/LANRILOR/TestDoc_P/PDF"
echo q > "$drive/LANRILOR/TestDoc_P/PDF/A000P001.pdf"
echo q > "$drive/LANRILOR/read.txt"
chmod 444 "$drive/LANRILOR/read.txt" "$drive/LANRILOR/TestDoc_P/PDF/A000P001.pdf"

export PATH="$root/stubs:$PATH" MONO_IOMAP=all SystemDrive="$drive"
xvfb-run -a bash -c '
  mono "$0" & pid=$!
  for i in $(seq 60); do
    ok=$(xdotool search --name "^OK$" 2>/dev/null | head -1)
    [ -n "$ok" ] && break; sleep 0.5
  done
  [ -n "$ok" ] && xdotool mousemove --window "$ok" 5 5 click 1
  wait $pid' "$exe"

passed=0; failed=0
for f in read.txt TestDoc_P/PDF/A000P001.pdf; do
  mode=$(stat -c %A "$drive/LANRILOR/$f"); group=$(stat -c %G "$drive/LANRILOR/$f")
  if [ "${mode:2:1}" = w ] && [ "${mode:5:1}" = w ] && [ "$group" = users ]; then
    passed=$((passed+1))
  else
    failed=$((failed+1)); echo "FAIL: $f is $mode, group $group"
  fi
done
rm -rf "$drive"
echo "$passed passed, $failed failed"
[ "$failed" = 0 ]
