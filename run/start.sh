#!/usr/bin/env bash
# Starts the SQL Server stand-in (with the schema) on 127.0.0.1:1433 unless something listens
# there already, gives a first run the settings in run/user.config, then starts the host.
set -euo pipefail
cd "$(dirname "$0")/.."
dotnet build src/App.vbproj -c Release -nologo -v q > /dev/null
dotnet build stubs/SqlServer/SqlServer.vbproj -c Release -nologo -v q > /dev/null
exe="$PWD/src/bin/Release/net48/App.exe"

mkdir -p run/data
if ! (exec 3<>/dev/tcp/127.0.0.1/1433) 2>/dev/null; then
    mono stubs/SqlServer/bin/Release/net48/SqlServer.exe --port 1433 --data run/data \
        --user host --password host-pw --schema src/Database/Schema.sql > run/data/sqlserver.log 2>&1 &
    sleep 2
fi

# My.Settings keeps a user's settings in a folder named after the program's location.
settings="$HOME/.local/share/CabineTRACK/App.exe_Url_$(printf 'file://%s' "$exe" | sha1sum | cut -c1-40)"
if [ ! -f "$settings/user.config" ]; then
    mkdir -p "$settings"
    cp run/user.config "$settings/user.config"
fi

export MONO_IOMAP=all
if [ -n "${DISPLAY:-}" ]; then exec mono "$exe"; else exec xvfb-run -a -s "-screen 0 1024x768x24" mono "$exe"; fi
