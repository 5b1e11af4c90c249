#!/usr/bin/env bash
# Starts StockWatch under Mono with what it needs from stubs/: the stand-in quote server on 127.0.0.1
# as its HTTP proxy, libcoredll.so beside it and MONO_IOMAP=all; on $DISPLAY, or in xvfb-run where there is none.
set -u
cd "$(dirname "$0")"
exe=002_StockWatch/src/bin/Debug/net48/StockWatch.exe
[ -f "$exe" ] || bash build.sh || exit 1
port=${QUOTESERVER_PORT:-8642}
mono stubs/QuoteServer/bin/Debug/net48/QuoteServer.exe "$port" &
server=$!
trap 'kill $server 2>/dev/null' EXIT
export MONO_IOMAP=all http_proxy=http://127.0.0.1:$port
if [ -n "${DISPLAY:-}" ]; then
    mono "$exe"
else
    xvfb-run -a -s "-screen 0 800x600x24" mono "$exe"
fi
