#!/bin/bash
# Builds and starts the server stand-in and the program (or, with "example" as first argument, the
# lanradex example) under the current DISPLAY. Lines typed here go to the server stand-in as events.
cd "$(dirname "$0")"
if [ "$1" = "example" ]; then shift; target=lanradex/example/example.vbproj; exe=lanradex/example/bin/Debug/net48/example.exe
else target=ixleza/src/ixleza.vbproj; exe=ixleza/src/bin/Debug/net48/ixleza.exe; fi
dotnet build -v q -nologo -clp:"ErrorsOnly;NoSummary" "$target" && dotnet build -v q -nologo -clp:"ErrorsOnly;NoSummary" stubs/server/server.vbproj || exit 1
(sleep 2; mono "$exe" "$@") &
cd stubs/server/bin/Debug/net48 && exec mono server.exe
