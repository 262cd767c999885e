#!/usr/bin/env bash
# Builds and starts IRLog on the current display with the stand-ins it needs (stubs/run-program.sh).
exec "$(dirname "$0")/../stubs/run-program.sh" IRLog/src/IRLog.vbproj IRLog/src/bin/Debug/IRLog.exe "$@"
