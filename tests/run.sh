#!/usr/bin/env bash
# Builds the program, the stand-ins in stubs/ and the tests, and runs the tests under Mono.
# Needs a display (DISPLAY, e.g. Xvfb). Ends with the line 'N passed, N failed'.
cd "$(dirname "$0")" || exit 2
dotnet build PelviVan.Tests.vbproj -nologo -v q || exit 1
cd bin/Debug/net48 || exit 2
mono "${NUGET_PACKAGES:-$HOME/.nuget/packages}/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe" \
    PelviVan.Tests.exe -parallel none | tee xunit.out
rc=${PIPESTATUS[0]}
sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/\1 \2 \3 \4/p' xunit.out |
    awk '{ printf "%d passed, %d failed, %d skipped\n", $1 - $2 - $3 - $4, $2 + $3, $4 }'
exit "$rc"
