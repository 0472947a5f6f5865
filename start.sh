#!/usr/bin/env bash
# Builds if needed, starts the quotes server's stand-in on 127.0.0.1:8765 (App.config's ServerUrl)
# with stubs/QuotesServer/data, then the client for the user given (alice by default); the stand-in
# ends when the client exits.
set -e
cd "$(dirname "$0")"
dotnet build src -nologo -v q
dotnet build stubs/QuotesServer -nologo -v q
mono stubs/QuotesServer/bin/Debug/net48/QuotesServer.exe 8765 stubs/QuotesServer/data &
server=$!
trap 'kill $server' EXIT
MONO_IOMAP=all mono src/bin/Debug/net48/ClientApplication.exe "${1:-alice}"
