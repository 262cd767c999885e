#!/usr/bin/env bash
# Runs the WinFormControls example form, with Debian's FTP server (pyftpdlib) on 127.0.0.1 serving a
# temporary folder for the FTP list view. Without a display it runs under Xvfb. Arguments pass through
# to the example (close=SECONDS closes the form after that time).
set -euo pipefail
cd "$(dirname "$0")/../.."
need=()
for p in python3-pyftpdlib xvfb xauth; do dpkg -s "$p" >/dev/null 2>&1 || need+=("$p"); done
[ ${#need[@]} -eq 0 ] || { apt-get update -qq; DEBIAN_FRONTEND=noninteractive apt-get install -y -qq "${need[@]}" >/dev/null; }
dotnet build examples/WinFormControls/WinFormControls.Example.vbproj -nologo -v q -clp:ErrorsOnly
work=$(mktemp -d); port=2122
mkdir "$work/ftp" "$work/ftp/reports" && echo "hello" > "$work/ftp/readme.txt"
/usr/bin/python3 tests/ftpserver.py $port "$work/ftp" > "$work/ftp.log" 2>&1 & ftp=$!
trap 'kill $ftp 2>/dev/null; rm -rf "$work"' EXIT
for i in $(seq 1 50); do (echo > /dev/tcp/127.0.0.1/$port) 2>/dev/null && break; sleep 0.2; done
export MONO_IOMAP=all
run=(mono examples/WinFormControls/bin/Debug/WinFormControls.Example.exe "ftp=127.0.0.1:$port,tester,secret" "$@")
if [ -n "${DISPLAY:-}" ]; then "${run[@]}"; else xvfb-run -a "${run[@]}"; fi
