#!/bin/sh
# Stand-in for the AtlasConnect server, which these machines lack: serves this folder's
# FileTransfer.asmx on 127.0.0.1 only, in the foreground (exec: this script's process id becomes
# the server's; stop it with SIGTERM).
#
#   start.sh [PORT]          PORT, else $ACSERVER_PORT, else 8090
#   URL: http://127.0.0.1:PORT/FileTransfer.asmx   (the first call takes a few seconds)
#
# Environment (each wins over the web.config appSetting of the same meaning):
#   ACSERVER_DATA_DIR    data folder            (appSetting DataFolder: /tmp/AtlasConnectServer/data)
#   ACSERVER_VERSION     GetVersion's answer    (appSetting ServerVersion: 4.0.8.1)
#   ACSERVER_USERS_FILE  users file             (appSetting UsersFile: users.xml in this folder)
# Debian 12's xsp4 (4.2) dies under its Mono 6.8 with a TypeLoadException (Mono.Security.Protocol.Tls
# is gone from Mono 6), so the host in bin/AtlasConnectServer.dll (Host.cs) serves the site through
# System.Web's ApplicationHost instead.
# Build first: dotnet build stubs/AtlasConnectServer/AtlasConnectServer.csproj
set -e
DIR=$(cd "$(dirname "$0")" && pwd)
PORT=${1:-${ACSERVER_PORT:-8090}}
if [ ! -f "$DIR/bin/AtlasConnectServer.dll" ]; then
    echo "start.sh: $DIR/bin/AtlasConnectServer.dll missing; build AtlasConnectServer.csproj first" >&2
    exit 1
fi
export MONO_IOMAP=all
# Each server gets its own ASP.NET temporary folder, so two servers of this folder do not meet.
TMPDIR="${TMPDIR:-/tmp}/AtlasConnectServer-$PORT"
export TMPDIR
mkdir -p "$TMPDIR"
exec mono --debug "$DIR/bin/AtlasConnectServer.dll" --port "$PORT" --root "$DIR"
