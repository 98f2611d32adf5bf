#!/bin/sh
# Runs the example under Xvfb, answering the report's own message box with Enter.
exec xvfb-run -a sh -c 'mono "$0" "$@" & P=$!
while kill -0 $P 2>/dev/null; do xdotool search --name "^CalroMex$" key --window %1 Return 2>/dev/null; sleep 1; done
wait $P' "$(dirname "$0")/bin/Debug/net48/Example.exe" "$@"
