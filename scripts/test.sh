#!/usr/bin/env bash
# Builds every part, starts the store and center databases and the CALRIZO host on loopback, and
# runs every test. Run it under xvfb-run where there is no display.
set -euo pipefail
root=$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)
dotnet build "$root/All.slnx" -nologo -v q -clp:NoSummary
bash "$root/scripts/center.sh"
source "$root/scripts/db.sh"
dotnet test "$root/All.slnx" --no-build
