#!/bin/sh
# Lays out beside RenmeVex what it starts, then starts it under Xvfb.
#   RenmeVex/run.sh [--layout-only]
# Build first (dotnet build of penDirector.sln, or of RenmeVex, GetStrokes, FormTestApp and stubs/gswin32c).
# Layout in RenmeVex/src/bin/Debug/net48:
#   ap701c/getstrokes.exe (+ GetStrokes' files): started with ap701c=1, working folder ap701c\, so that
#       GetStrokes' "..\GetStrokes.log" lands beside RenmeVex, where RenmeVex reads it; getstrokes.exe beside
#       RenmeVex too, for ap701c=0.
#   wintab/Wintab.exe (FormTestApp), gswin32c/gswin32c.exe and gswin32c/gswin32cduplex[tumble]/gswin32c.exe (the shim).
set -e
ROOT=$(cd "$(dirname "$0")/.." && pwd)
OUT="$ROOT/RenmeVex/src/bin/Debug/net48"
GS="$ROOT/GetStrokes/bin/Debug/net48"
WT="$ROOT/FormTestApp/bin/Debug/net48"
SH="$ROOT/stubs/gswin32c/bin/Debug/net48"
[ -f "$OUT/RenmeVex.exe" ] || { echo "build RenmeVex first" >&2; exit 1; }
if [ -f "$GS/GetStrokes.exe" ]; then
  for d in "$OUT" "$OUT/ap701c"; do
    mkdir -p "$d"
    for f in "$GS"/*; do
      [ -f "$f" ] || continue
      case "$(basename "$f")" in
        GetStrokes.exe) cp "$f" "$d/getstrokes.exe" ;;
        GetStrokes.exe.config) cp "$f" "$d/getstrokes.exe.config" ;;
        GetStrokes.pdb) cp "$f" "$d/getstrokes.pdb" ;;
        *) [ -e "$d/$(basename "$f")" ] || cp "$f" "$d/" ;;
      esac
    done
  done
else
  echo "warning: $GS/GetStrokes.exe not built" >&2
fi
if [ -f "$WT/Wintab.exe" ]; then
  mkdir -p "$OUT/wintab" && cp -r "$WT"/. "$OUT/wintab/"
else
  echo "warning: $WT/Wintab.exe not built" >&2
fi
if [ -f "$SH/gswin32c.exe" ]; then
  for d in gswin32c gswin32c/gswin32cduplex gswin32c/gswin32cduplextumble; do
    mkdir -p "$OUT/$d" && cp "$SH"/gswin32c.exe* "$OUT/$d/"
  done
else
  echo "warning: $SH/gswin32c.exe not built" >&2
fi
[ "$1" = "--layout-only" ] && exit 0
cd "$OUT"
# stdin from /dev/null: GetStrokes, started by RenmeVex, waits for a console line when its service check fails.
LD_LIBRARY_PATH="$SH/cups" MONO_IOMAP=all exec xvfb-run -a mono RenmeVex.exe < /dev/null
