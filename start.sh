#!/usr/bin/env bash
# Builds the updater and both stand-ins, serves stubs/www with the stand-in update server on 127.0.0.1:$PORT,
# and runs the updater through it (http_proxy); the server stops when the updater exits.
set -e
cd "$(dirname "$0")"
port=${PORT:-18080}
for p in src stubs/UpdateServer stubs/CustomizeWebtool; do dotnet build -nologo -v q "$p"; done
echo old > "src/bin/Debug/net48/Customize Webtool.exe"  # the updater only replaces a copy that exists
mono stubs/UpdateServer/bin/Debug/net48/UpdateServer.exe "$port" stubs/www YOUR_PASS_PHRASE 1.0.0 &
trap "kill $!" EXIT
until (: > /dev/tcp/127.0.0.1/$port) 2>/dev/null; do sleep 0.2; done
http_proxy=http://127.0.0.1:$port mono src/bin/Debug/net48/CWTupdater.exe
