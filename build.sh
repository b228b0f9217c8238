#!/bin/bash
# Builds every part (All.slnx) for net48 and runs every test project under Mono.
# Run it as the README says: xvfb-run -a env MONO_IOMAP=all bash build.sh
set -o pipefail
cd "$(dirname "$0")"
dotnet build All.slnx -nologo -v:q || exit 1
log=$(mktemp)
dotnet test All.slnx --no-build -nologo -m:1 2>&1 | tee "$log"
status=$?
awk '/(Passed|Failed)! +- +Failed:/ { gsub(",", ""); f += $4; p += $6 } END { print "Total: " p " passed, " f " failed" }' "$log"
rm -f "$log"
exit $status
