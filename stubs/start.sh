#!/usr/bin/env bash
# Builds the updater and the stand-in update server, starts the server on a local port (PORT,
# 8731 by default) and runs Update.exe under Mono with http_proxy pointing at it; the server is
# stopped when the updater closes.
set -e
cd "$(dirname "$0")/.."
port=${PORT:-8731}
dotnet build src
dotnet build stubs/UpdateServer
mono stubs/UpdateServer/bin/Debug/net48/UpdateServer.exe "$port" stubs/UpdateServer/www &
trap "kill $!" EXIT
for try in $(seq 50); do (echo > "/dev/tcp/127.0.0.1/$port") 2>/dev/null && break; sleep 0.2; done
cd src/bin/Debug/net48
MONO_IOMAP=all http_proxy="http://127.0.0.1:$port" mono Update.exe
