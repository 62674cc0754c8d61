#!/bin/sh
# Stand-in for a Windows desktop on Linux: runs a command with Mono's mapping of the program's
# backslash paths (MONO_IOMAP=all), the stand-in disk tools (SystemRoot) and the stand-in disks
# (OS2GO_DISKS, stubs/disks.txt unless set); with no display, on a new Xvfb display with the
# openbox window manager, which minimizes windows.
here=$(cd "$(dirname "$0")" && pwd)
export MONO_IOMAP=all SystemRoot="$here/windows" OS2GO_DISKS="${OS2GO_DISKS:-$here/disks.txt}"
[ -n "$DISPLAY" ] && exec "$@"
exec xvfb-run -a -s "-screen 0 1024x768x24" sh -c 'openbox 2>/dev/null & sleep 1; exec "$@"' sh "$@"
