#!/usr/bin/env bash
# Builds and starts IRLog on the current display with the stand-ins it needs (stubs/run-program.sh).
exec "$(dirname "$0")/../stubs/run-program.sh" 008_IRLog/src/IRLog.vbproj 008_IRLog/src/bin/Debug/IRLog.exe "$@"
