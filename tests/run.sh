#!/bin/bash
# Builds the program and its tests, then runs the tests under Mono on a virtual display.
# The xunit runner is copied beside tests.dll and run in one AppDomain, so that the program's
# BaseDirectory is that folder, as it is beside universal.exe.
set -o pipefail
cd "$(dirname "$0")"
dotnet build tests.vbproj -c Debug -nologo -v q || exit 1
out=bin/Debug/net48
cp ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/* "$out"/
cd "$out"
export LANG=es_ES.UTF-8 MONO_IOMAP=all
xvfb-run -a mono xunit.console.exe tests.dll -noshadow -appdomains denied -parallel none "$@" 2>&1 | grep -v "Gtk-WARNING\|Using the fallback 'C' locale" | tee /tmp/xunit-out.txt
rc=$?
summary=$(grep -E "Total: [0-9]+" /tmp/xunit-out.txt | tail -1)
total=$(echo "$summary" | sed -E 's/.*Total: ([0-9]+).*/\1/')
errors=$(echo "$summary" | sed -E 's/.*Errors: ([0-9]+).*/\1/')
failed=$(echo "$summary" | sed -E 's/.*Failed: ([0-9]+).*/\1/')
skipped=$(echo "$summary" | sed -E 's/.*Skipped: ([0-9]+).*/\1/')
[ -z "$total" ] && { echo "0 passed, 1 failed"; exit 1; }
echo "$((total - failed - skipped - errors)) passed, $((failed + errors)) failed"
exit $rc
