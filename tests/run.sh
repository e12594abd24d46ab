#!/usr/bin/env bash
# The test command: builds everything, starts the server side (hosting/start.sh) and a display for
# the Windows Forms client, runs every test project and ends with one line of passed and failed counts.
set -e
cd "$(dirname "$0")/.."
dotnet build ProductSystem.slnx
bash hosting/start.sh
if [ -z "$DISPLAY" ]; then
    export DISPLAY=:99
    pgrep -x Xvfb >/dev/null || { Xvfb :99 -screen 0 1280x1024x24 >/dev/null 2>&1 & sleep 2; }
fi
set +e
dotnet test ProductSystem.slnx --no-build -m:1 2>&1 | tee /tmp/productsystem/test.log
rc=${PIPESTATUS[0]}
awk '/(Passed|Failed)! / { for (i = 1; i < NF; i++) { if ($i == "Passed:") p += $(i+1); if ($i == "Failed:") f += $(i+1) } }
     END { printf "%d passed, %d failed\n", p, f }' /tmp/productsystem/test.log
exit $rc
