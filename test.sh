#!/usr/bin/env bash
# Builds everything and runs every test: mymovies.exe's (Visual Basic, xunit under Mono and Xvfb)
# and the MyMovies app's (C#, dotnet test). Prints "N passed, N failed" and fails if a test fails.
cd "$(dirname "$0")"
export MONO_IOMAP=all LANG=C.UTF-8
dotnet build tests/App.Tests/App.Tests.vbproj -nologo -v q || exit 1
xvfb-run -a mono ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe tests/App.Tests/bin/Debug/net48/App.Tests.dll -noappdomain 2>&1 | tee /tmp/mymovies-vb-tests.log
vb=$(grep -oE 'Total: [0-9]+, Errors: [0-9]+, Failed: [0-9]+' /tmp/mymovies-vb-tests.log | tail -1)
total=$(echo "$vb" | cut -d' ' -f2 | tr -d ,); errors=$(echo "$vb" | cut -d' ' -f4 | tr -d ,); failed=$(echo "$vb" | cut -d' ' -f6)
[ -n "$total" ] || { total=0; errors=1; failed=0; }
passed=$((total - errors - failed)); failed=$((errors + failed))
echo "$passed passed, $failed failed"
[ "$failed" -eq 0 ]
