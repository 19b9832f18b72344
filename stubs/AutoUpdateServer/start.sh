#!/bin/sh
# Stand-in for the update server, which these machines lack: serves the token endpoint and
# api/AutoUpdate/* on 127.0.0.1 only, in the foreground (exec: stop it with SIGTERM).
#   start.sh [PORT] [DATA_FOLDER]    PORT default 8091; DATA_FOLDER default /tmp/AutoUpdateServer
# The data folder's settings.json gives the login, the schedule and the update zip; a first run
# copies settings.json of this folder there. What the clients send is kept in DATA_FOLDER/received.
# Build first: dotnet build stubs/AutoUpdateServer/AutoUpdateServer.csproj
set -e
DIR=$(cd "$(dirname "$0")" && pwd)
PORT=${1:-8091}
DATA=${2:-/tmp/AutoUpdateServer}
mkdir -p "$DATA"
[ -f "$DATA/settings.json" ] || cp "$DIR/settings.json" "$DATA/settings.json"
exec mono "$DIR/bin/AutoUpdateServer.exe" --port "$PORT" --data "$DATA"
