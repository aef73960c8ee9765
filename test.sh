#!/usr/bin/env bash
# Builds everything and runs every test: mymovies.exe's (Visual Basic, xunit under Mono and Xvfb)
# and the MyMovies app's (C#, dotnet test). Xvfb runs a window manager, which activates the forms. Prints "N passed, N failed" and fails if a test fails.
cd "$(dirname "$0")"
export MONO_IOMAP=all LANG=C.UTF-8
log=$(mktemp -d)
dotnet build tests/App.Tests/App.Tests.vbproj -nologo -v q && dotnet build stubs/Host/Host.vbproj -nologo -v q &&
  xvfb-run -a sh -c 'openbox & sleep 1; exec mono ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe tests/App.Tests/bin/Debug/net48/App.Tests.dll -noappdomain' 2>&1 | tee "$log/vb"
dotnet test tests/MyMovies.Tests -nologo 2>&1 | tee "$log/cs"
vb=$(grep -oE 'Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+' "$log/vb" | tail -1 | grep -oE '[0-9]+' | tr '\n' ' ')
read -r total errors failed <<< "$vb"
[ -n "$total" ] || { total=0; errors=1; failed=0; }
cs_passed=$(grep -E '^(Passed|Failed)!' "$log/cs" | tail -1 | grep -oE 'Passed: +[0-9]+' | grep -oE '[0-9]+')
cs_failed=$(grep -E '^(Passed|Failed)!' "$log/cs" | tail -1 | grep -oE 'Failed: +[0-9]+' | grep -oE '[0-9]+')
[ -n "$cs_passed" ] || { cs_passed=0; cs_failed=1; }
passed=$((total - errors - failed + cs_passed)); failed=$((errors + failed + cs_failed))
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ]
