#!/usr/bin/env bash
# Starts EasyNET on its store database: brings PostgreSQL up (scripts/db.sh), builds the program
# and runs it from its output folder, which holds DBConect.xml.
set -euo pipefail
root=$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)
source "$root/scripts/db.sh"
dotnet build "$root/003_EasyNET/src/EasyNET.vbproj" -nologo -v q -clp:NoSummary
cd "$root/003_EasyNET/src/bin/Debug/net48"
exec mono EasyNET.exe
