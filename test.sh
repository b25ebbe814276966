#!/usr/bin/env bash
# Builds and serves the site as start.sh does, runs the tests in tests/ against it, then stops the servers.
set -u
cd "$(dirname "$0")"
mkdir -p .run
./start.sh > .run/site.log 2>&1 &
site=$!
trap 'kill $site 2>/dev/null; wait $site' EXIT
for i in $(seq 180); do
    curl -s -o /dev/null --max-time 60 http://127.0.0.1:8080/ && break
    kill -0 $site 2>/dev/null || { cat .run/site.log; exit 1; }
    sleep 1
done
dotnet test tests/SelleVo.Tests.vbproj 2>&1 | tee .run/test.log
status=${PIPESTATUS[0]}
sed -n 's/.*Failed: *\([0-9]*\), Passed: *\([0-9]*\),.*/\2 passed, \1 failed/p' .run/test.log
exit $status
