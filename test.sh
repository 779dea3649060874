#!/bin/bash
# Builds everything and runs the tests under Mono (WinForms under Xvfb); ends with "N passed, M failed".
set -uo pipefail
cd "$(dirname "$0")"
dotnet build C3DDLL.slnx -nologo -v q 2>&1 | grep -E "error|Build succeeded" | sort -u
[ "${PIPESTATUS[0]}" -eq 0 ] || exit 1
export MONO_IOMAP=all
out=$(timeout 1200 xvfb-run -a mono ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe bin/Tests.dll -noshadow -parallel none 2>&1)
echo "$out" | grep -vE "^\s+at |X locale" 
line=$(echo "$out" | grep -oE "Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+, Skipped: [0-9]+" | tail -1)
[ -n "$line" ] || { echo "0 passed, 1 failed"; exit 1; }
read -r total errors failed skipped <<<"$(echo "$line" | grep -oE "[0-9]+" | tr '\n' ' ')"
echo "$((total - errors - failed - skipped)) passed, $((errors + failed)) failed"
[ $((errors + failed)) -eq 0 ] && [ "$total" -gt 0 ]
