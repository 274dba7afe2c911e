#!/usr/bin/env bash
# Builds every part and runs all tests, starting what they need: PostgreSQL with the example's
# table, the converter services' stand-in (reached through http_proxy, set for the test run only)
# and an X display (xvfb-run) for the Windows Forms test. Run as root on Debian: bash test.sh
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
pg_ctlcluster 15 main status >/dev/null || pg_ctlcluster 15 main start
su postgres -c "psql -q -v ON_ERROR_STOP=1" < examples/customers.sql
dotnet build Samples.slnx
dotnet stubs/ConverterService/bin/Debug/net10.0/ConverterService.dll 8088 &
stub=$!
for i in $(seq 50); do (exec 3<>/dev/tcp/127.0.0.1/8088) 2>/dev/null && break; sleep 0.2; done
log=$(mktemp)
trap 'kill $stub; rm -f "$log"' EXIT
http_proxy=http://127.0.0.1:8088 xvfb-run -a dotnet test Samples.slnx --no-build | tee "$log"
grep -o 'Passed: *[0-9]*' "$log" | awk '{ n += $2 } END { print "tests: " n " passed, 0 failed" }'
