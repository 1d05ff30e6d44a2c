#!/usr/bin/env bash
# The README's test command (as root, with the packages the README lists): starts Xvfb, the test
# vsftpd and the cover-image stand-in, builds everything and runs every test.
set -eu
cd "$(dirname "$0")/.."
export DISPLAY="${DISPLAY:-:99}" MONO_IOMAP=all NOWBOOK_COVERS="${NOWBOOK_COVERS:-/tmp/nowbook-covers}"
port="${NOWBOOK_COVER_PORT:-18089}"
bash tests/services.sh
mkdir -p "$NOWBOOK_COVERS"
python3 stubs/coverserver.py "$port" "$NOWBOOK_COVERS" &
cover=$!
trap 'kill $cover' EXIT
dotnet build NowBook.slnx
# NowBook's INI calls load libkernel32.so, built beside NowBook.exe in the test output.
http_proxy="http://127.0.0.1:$port" LD_LIBRARY_PATH="$PWD/tests/NowBook.Tests/bin/Debug/net48" \
  dotnet test NowBook.slnx --no-build
