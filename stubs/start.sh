#!/usr/bin/env bash
# Builds the updater and the stand-ins, starts the stand-in update server, and starts the updater
# against it, with ApplicationData in a scratch folder that holds an installed (old) server file.
set -e
cd "$(dirname "$0")/.."
for project in src stubs/UpdateServer stubs/RemoteControlServer; do dotnet build -v q "$project"; done
port=${PORT:-18080}
mono stubs/UpdateServer/bin/Debug/net48/UpdateServer.exe "$port" stubs/www &
trap "kill $!" EXIT
until (echo > "/dev/tcp/127.0.0.1/$port") 2>/dev/null; do sleep 0.2; done
export XDG_CONFIG_HOME=$(mktemp -d)
mkdir "$XDG_CONFIG_HOME/Remote Control Server"
echo "old server" > "$XDG_CONFIG_HOME/Remote Control Server/Remote Control Server.exe"
echo "ApplicationData: $XDG_CONFIG_HOME"
MONO_IOMAP=all http_proxy=http://127.0.0.1:$port $([ -z "$DISPLAY" ] && echo xvfb-run -a) mono src/bin/Debug/net48/RemoteControlServerUpdater.exe
