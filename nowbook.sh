#!/usr/bin/env bash
# The README's start command: builds NowBook and runs it under Mono from its own folder, as on
# Windows, with the stand-ins of stubs/: libkernel32.so beside NowBook.exe for the INI calls, and
# the cover-image server, reached through http_proxy.
set -eu
root="$(cd "$(dirname "$0")" && pwd)"
bin="$root/src/NowBook/bin/Debug/net48"
port="${NOWBOOK_COVER_PORT:-18089}"
dotnet build "$root/src/NowBook/NowBook.vbproj" -nologo -v quiet
mkdir -p "${NOWBOOK_COVERS:=$bin/covers}"
python3 "$root/stubs/coverserver.py" "$port" "$NOWBOOK_COVERS" &
cover=$!
trap 'kill $cover' EXIT
cd "$bin"
MONO_IOMAP=all http_proxy="http://127.0.0.1:$port" mono NowBook.exe
