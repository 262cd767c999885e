#!/usr/bin/env bash
# Builds and starts ZenviNix Manager on the current display with the stand-ins it needs
# (stubs/run-program.sh). Switches pass through:
#   RalveFen/run.sh [/backup] [/reports]
exec "$(dirname "$0")/../stubs/run-program.sh" RalveFen/src/RalveFen.vbproj RalveFen/src/bin/Debug/RalveFen.exe "$@"
