#!/usr/bin/env bash
# Runs the DEncrypt example from the command line as D-Encrypt's own program would be run:
# a folder encrypted silently (each file zipped, then encrypted), then decrypted back.
# Without arguments the example opens the automation editor: xvfb-run -a mono examples/DEncrypt/bin/Debug/DEncrypt.Example.exe
set -euo pipefail
cd "$(dirname "$0")/../.."
dotnet build examples/DEncrypt/DEncrypt.Example.csproj -nologo -v q -clp:ErrorsOnly
export MONO_IOMAP=all
work=$(mktemp -d); trap 'rm -rf "$work"' EXIT
mkdir -p "$work/src/sub" "$work/enc" "$work/dec"
echo "first file" > "$work/src/a.txt"; echo "second file" > "$work/src/sub/b.txt"
exe=examples/DEncrypt/bin/Debug/DEncrypt.Example.exe
mono $exe /e /s /c /key=example "/dest=$work/enc" "$work/src"
find "$work/enc" -type f
mono $exe /d /s /key=example "/dest=$work/dec" "$work/enc"
find "$work/dec" -type f
