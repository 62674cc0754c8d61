#!/bin/sh
# Stand-in for Windows path handling and file association on non-Windows builds.
# - The program builds its paths with backslashes (sAppPath & "\images\en\start.jpg").
#   MONO_IOMAP=all maps them for file I/O and Shell, but not for Image.FromFile: beside the
#   output folder, a link with the literal backslash name (bin/Debug/net48\images\en\start.jpg)
#   points at each file under images/.
# - Mono 6.8 hands no document to xdg-open: Process.Start of a file that is not executable
#   fails. So help/readme_<lang>.pdf in the output folder is a small executable that opens the
#   PDF of src/help/ with xdg-open, as Windows' file association would.
# Usage: backslash-links.sh OUTPUT-FOLDER HELP-FOLDER
cd "$1" || exit 1
for f in $(find images -type f); do
  ln -sfn "$PWD/$f" "../$(basename "$PWD")\\$(printf %s "$f" | tr / '\\')"
done
mkdir -p help
for f in "$2"/*.pdf; do
  printf '#!/bin/sh\nexec xdg-open "%s"\n' "$f" > "help/${f##*/}" && chmod +x "help/${f##*/}"
done
