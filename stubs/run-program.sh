#!/usr/bin/env bash
# Builds one of the suite's programs and starts it on the current display, with the stand-ins it
# needs on this machine: the SQL Server stand-in (port 14330, the Server of the default config.xml)
# over a database file kept in the user's data folder, shared by both programs so work persists
# between runs, and the update server stand-in (port 18080, VersionCheckUrl in App.config) with the
# versions it publishes. A stand-in already listening on its port is used as it is.
#   stubs/run-program.sh <project file> <program exe> [switches...]
set -euo pipefail
cd "$(dirname "$0")/.."
project=$1; exe=$2; shift 2

need=()
for p in mono-complete libmono-sqlite4.0-cil python3; do
  dpkg -s "$p" >/dev/null 2>&1 || need+=("$p")
done
if [ ${#need[@]} -gt 0 ]; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq "${need[@]}" >/dev/null
fi

for p in stubs/SqlServer/SqlServerStandIn.csproj stubs/UpdateServer/RemoteHelp/RemoteHelp.csproj "$project"; do
  dotnet build "$p" -nologo -v q -clp:ErrorsOnly -clp:NoSummary
done

data="${XDG_DATA_HOME:-$HOME/.local/share}/GARVADOR"
# Mono's local event log holds a log once its folder exists; Windows always has the Application log.
mkdir -p "$data/eventlog/Application"
export MONO_IOMAP=all
export MONO_EVENTLOG_TYPE="local:$data/eventlog"

pids=()
cleanup() { for p in "${pids[@]:-}"; do [ -n "$p" ] && kill "$p" 2>/dev/null || true; done; }
trap cleanup EXIT

port=14330
if ! (echo > /dev/tcp/127.0.0.1/$port) 2>/dev/null; then
  mono stubs/SqlServer/bin/SqlServerStandIn.exe $port "$data/GARVADOR.db" database/GARVADOR.sql > "$data/sqlserver.log" 2>&1 &
  pids+=($!)
  for i in $(seq 1 50); do (echo > /dev/tcp/127.0.0.1/$port) 2>/dev/null && break; sleep 0.2; done
fi
if ! (echo > /dev/tcp/127.0.0.1/18080) 2>/dev/null; then
  python3 stubs/UpdateServer/updateserver.py 18080 > "$data/updateserver.log" 2>&1 &
  pids+=($!)
fi

cd "$(dirname "$exe")"
mono "$(basename "$exe")" "$@"
