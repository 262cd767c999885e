#!/usr/bin/env bash
# Installs what is missing, builds the suite and runs every test assembly under Mono,
# with the SQL Server stand-in started on 127.0.0.1 for the tests that need a database.
set -euo pipefail
cd "$(dirname "$0")"
root=$(pwd)

# Debian packages the build, the run and the stand-ins need.
need=()
for p in mono-complete libmono-sqlite4.0-cil xvfb xauth python3-pyftpdlib hunspell-en-us openssh-server; do
  dpkg -s "$p" >/dev/null 2>&1 || need+=("$p")
done
if [ ${#need[@]} -gt 0 ]; then
  apt-get update -qq
  DEBIAN_FRONTEND=noninteractive apt-get install -y -qq "${need[@]}" >/dev/null
fi

dotnet build Suite.slnx -nologo -v q -clp:ErrorsOnly

export MONO_IOMAP=all
work=$(mktemp -d)
export MONO_EVENTLOG_TYPE="local:$work/eventlog"
# A free port on 127.0.0.1 for the SQL Server stand-in, unless one is given.
export GARVADOR_SQL_PORT=${GARVADOR_SQL_PORT:-$(python3 -c 'import socket; s=socket.socket(); s.bind(("127.0.0.1", 0)); print(s.getsockname()[1])')}
pids=()
cleanup() { for p in "${pids[@]:-}"; do [ -n "$p" ] && kill "$p" 2>/dev/null || true; done; rm -rf "$work"; }
trap cleanup EXIT

if [ -f stubs/SqlServer/bin/SqlServerStandIn.exe ]; then
  mono stubs/SqlServer/bin/SqlServerStandIn.exe "$GARVADOR_SQL_PORT" "$work/GARVADOR.db" database/GARVADOR.sql > "$work/sqlserver.log" 2>&1 &
  pids+=($!)
  for i in $(seq 1 50); do (echo > /dev/tcp/127.0.0.1/$GARVADOR_SQL_PORT) 2>/dev/null && break; sleep 0.2; done
  export GARVADOR_SQL_REQUIRED=1
fi

runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe)
status=0; passed=0; failed=0; skipped=0
for dll in $(find tests -path "*/bin/*" -name "*.Tests.dll" | sort); do
  name=$(basename "$dll" .dll); log="$work/$name.log"
  echo "== $name"
  # A test that waits on a window no one answers fails the run instead of holding it.
  setsid timeout 1200 xvfb-run -a mono "$runner" "$dll" -noshadow -nologo -verbose > "$log" 2>&1 &
  pid=$!
  # Mono at times hangs unloading the test domain after the last test has finished; the results
  # are in the log by then, so the runner has a minute to exit and is stopped after that.
  until ! kill -0 $pid 2>/dev/null || grep -q "Finished: *$name\$" "$log"; do sleep 1; done
  for i in $(seq 1 60); do kill -0 $pid 2>/dev/null || break; sleep 1; done
  kill -0 $pid 2>/dev/null && echo "(the runner did not exit after $name finished: stopped)"
  kill -- -$pid 2>/dev/null || true
  wait $pid || true
  grep -v '\[STARTING\]\|\[FINISHED\]' "$log" || true
  f=$(grep -c '\[FAIL\]' "$log" || true); k=$(grep -c '\[SKIP\]' "$log" || true)
  passed=$((passed + $(grep -c '\[FINISHED\]' "$log" || true) - f - k)); failed=$((failed + f)); skipped=$((skipped + k))
  # The assembly counts only when the runner finished it with no failure.
  grep -q "Finished: *$name\$" "$log" && [ "$f" -eq 0 ] || status=1
done
echo "$passed passed, $failed failed, $skipped skipped"
exit $status
