#!/usr/bin/env bash
# Builds everything, then runs both parts' tests under Mono with xunit's console runner inside xvfb-run,
# with the stand-in quote server on 127.0.0.1 as the HTTP proxy. Ends with the line "N passed, N failed".
set -u
cd "$(dirname "$0")"
bash build.sh || exit 1
export MONO_IOMAP=all
port=${QUOTESERVER_PORT:-18642}
log=$(mktemp)
mono stubs/QuoteServer/bin/Debug/net48/QuoteServer.exe "$port" > "$log" &
server=$!
trap 'kill $server 2>/dev/null; rm -f "$log"' EXIT
for _ in $(seq 50); do grep -q listening "$log" && break; sleep 0.2; done
export http_proxy=http://127.0.0.1:$port
xunit=${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe
passed=0 failed=0 status=0
for tests in 002_StockWatch/tests/bin/Debug/net48/StockWatch.Tests.dll 001_CustomInstaller/tests/bin/Debug/net48/CustomInstaller.Tests.dll; do
    out=$(timeout 900 xvfb-run -a -s "-screen 0 800x600x24" mono "$xunit" "$tests" -parallel none -noshadow -appdomains denied 2>&1) || status=1
    echo "$out"
    totals=$(echo "$out" | grep -o 'Total: [0-9]*, Errors: [0-9]*, Failed: [0-9]*, Skipped: [0-9]*' | tail -n 1)
    [ -n "$totals" ] || { status=1; failed=$((failed + 1)); continue; }
    read -r total errors fails skipped <<< "$(echo "$totals" | tr -dc '0-9 ')"
    passed=$((passed + total - fails - skipped))
    failed=$((failed + errors + fails))
done
echo "$passed passed, $failed failed"
exit $status
