#!/usr/bin/env bash
# Builds the updater, copies it with its stand-ins onto the media folder given, and starts it
# from there, as users run it from their update media: bash start.sh MEDIA
set -e
here=$(cd "$(dirname "$0")" && pwd)
media=$(cd "${1:?usage: start.sh MEDIA}" && pwd)
dotnet build "$here/src" -nologo -v q
cp "$here/src/bin/Debug/net48/AlroVik.exe" "$media/"
gcc -shared -fPIC -o "$media/libcoredll.so" "$here/stubs/coredll.c"
cd "$media"
MONO_IOMAP=all exec mono AlroVik.exe
