#!/usr/bin/env bash
# Runs the DataTools example with its servers on this machine: the SQL Server stand-in (for
# ClassBuilder), an ODBC data source over the stand-in's SQLite file (Debian's unixodbc and
# libsqliteodbc), and Debian's aiosmtpd mail server on 127.0.0.1:2525 (for CWebMail).
set -euo pipefail
cd "$(dirname "$0")/../.."
need=()
for p in unixodbc libsqliteodbc python3-aiosmtpd; do dpkg -s "$p" >/dev/null 2>&1 || need+=("$p"); done
[ ${#need[@]} -eq 0 ] || { apt-get update -qq; DEBIAN_FRONTEND=noninteractive apt-get install -y -qq "${need[@]}" >/dev/null; }
dotnet build Suite.slnx -nologo -v q -clp:ErrorsOnly
work=$(mktemp -d); port=$(python3 -c 'import socket; s=socket.socket(); s.bind(("127.0.0.1", 0)); print(s.getsockname()[1])')
mono stubs/SqlServer/bin/SqlServerStandIn.exe $port "$work/GARVADOR.db" database/GARVADOR.sql > "$work/sql.log" 2>&1 & sql=$!
/usr/bin/python3 -m aiosmtpd -n -l 127.0.0.1:2525 > "$work/mail.log" 2>&1 & mail=$!
trap 'kill $sql $mail 2>/dev/null; rm -rf "$work"' EXIT
for i in $(seq 1 50); do (echo > /dev/tcp/127.0.0.1/$port) 2>/dev/null && break; sleep 0.2; done
printf '[GARVADOR]\nDriver = %s\nDatabase = %s\n' "$(ls /usr/lib/*/odbc/libsqlite3odbc.so | head -1)" "$work/GARVADOR.db" > "$work/odbc.ini"
ODBCINI="$work/odbc.ini" mono examples/DataTools/bin/Debug/DataTools.Example.exe sql=$port odbc=GARVADOR mail
echo "mail server received: $(grep -c 'MESSAGE FOLLOWS' "$work/mail.log") message(s)"
