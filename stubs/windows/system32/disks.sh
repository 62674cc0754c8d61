# Shared by the stand-ins for Windows' disk tools in this folder: they act only on the stand-in
# disks that the file named by OS2GO_DISKS describes (one volume a line: disk index, volume
# folder, size in bytes, USB vendor id), and record each change, one line, in "$OS2GO_DISKS.log".
record() { echo "$*" >> "$OS2GO_DISKS.log"; }
fail() { echo "$*" >&2; exit 1; }
# volume ARG: the described volume folder that ARG names ("/E", "/E\" or "/E/"), or failure
volume() {
  v=$(printf %s "$1" | tr '\\' /); v=${v%/}
  awk -v v="$v" '!/^#/ && $2 == v { print v; found = 1; exit } END { exit !found }' "$OS2GO_DISKS" ||
    fail "not a stand-in volume: $1"
}
# volumes_on DISK: the volume folders on that disk, or failure when no volume is described on it
volumes_on() {
  awk -v d="$1" '!/^#/ && $1 == d { print $2; found = 1 } END { exit !found }' "$OS2GO_DISKS" ||
    fail "not a stand-in disk: $1"
}
# empty FOLDER: removes everything in the volume folder, keeping the folder
empty() { mkdir -p "$1" && find "$1" -mindepth 1 -maxdepth 1 -exec rm -rf {} +; }
