#!/usr/bin/env bash
# Builds the site and serves src/ on http://127.0.0.1:8080/ (fastcgi-mono-server4 behind nginx)
# in the foreground; stopping it (Ctrl+C) ends both servers.
set -e
cd "$(dirname "$0")"
dotnet build src/SelleVo.vbproj
dotnet build stubs/MembershipStandIn.vbproj
mkdir -p .run
trap 'kill $servers 2>/dev/null' EXIT
trap 'exit' INT TERM
fastcgi-mono-server4 /applications=/:"$PWD/src" /socket=tcp:127.0.0.1:9081 &
servers=$!
nginx -p "$PWD/" -c nginx.conf -e stderr &
servers="$servers $!"
wait -n
