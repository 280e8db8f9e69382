#!/bin/bash
# Builds the solution and runs the xunit tests (net48) under Mono, then prints "N passed, N failed, N skipped".
set -uo pipefail
cd "$(dirname "$0")"
export MONO_ENV_OPTIONS=--debug
timeout 1200 dotnet build welvaLio.slnx -nologo -v q -clp:ErrorsOnly || exit 1
LOG=$(mktemp)
timeout 1800 xvfb-run -a dotnet test welvaLio.slnx --no-build -nologo 2>&1 | tee "$LOG"
RC=${PIPESTATUS[0]}
awk '/(Passed|Failed)! +- +Failed:/ { gsub(",",""); for(i=1;i<=NF;i++){ if($i=="Failed:")f+=$(i+1); if($i=="Passed:")p+=$(i+1); if($i=="Skipped:")s+=$(i+1) } n++ }
     END { if(n==0){print "0 passed, 0 failed"; exit 0} printf "%d passed, %d failed, %d skipped\n", p, f, s }' "$LOG"
rm -f "$LOG"
exit $RC
