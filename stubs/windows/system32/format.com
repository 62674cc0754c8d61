#!/bin/sh
# Stand-in for Windows' format.com on the stand-in disks (see disks.sh): "E:/FS:NTFS/V:/Y" empties
# the volume folder and records the new file system.
. "$(dirname "$0")/disks.sh"
vol=$(volume "${1%%/FS:*}") || exit 1
fs=${1#*/FS:}; fs=${fs%%/*}
empty "$vol" && record "format $vol $fs"
