#!/usr/bin/env bash
# Builds the program, its stand-ins and the tests, then runs the tests under Mono and Xvfb.
set -euo pipefail
cd "$(dirname "$0")/.."
dotnet build src/DockingPC2.vbproj -nologo -v q -clp:ErrorsOnly
dotnet build stubs/Station/Station.vbproj -nologo -v q -clp:ErrorsOnly
cc -shared -fPIC -O2 -o stubs/ptyshim/ptyshim.so stubs/ptyshim/ptyshim.c -ldl
dotnet build tests/DockingPC2.Tests.vbproj -nologo -v q -clp:ErrorsOnly
# The runner sits beside the tests, so that Application.StartupPath is tests/bin as it is bin/ for the program.
cp -r ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/. tests/bin/
(cd tests && for f in bin/bmp/*; do ln -sf "$f" "bin\\bmp\\${f##*/}"; done)
xml=$(mktemp)
set +e
MONO_IOMAP=all MONO_REGISTRY_PATH="$(mktemp -d)" LD_PRELOAD="$PWD/stubs/ptyshim/ptyshim.so" \
    xvfb-run -a mono tests/bin/xunit.console.exe tests/bin/DockingPC2.Tests.dll -noshadow -parallel none -appdomains denied -xml "$xml"
rc=$?
set -e
passed=$(grep -o 'passed="[0-9]*"' "$xml" | head -1 | tr -dc 0-9)
failed=$(grep -o 'failed="[0-9]*"' "$xml" | head -1 | tr -dc 0-9)
echo "${passed:-0} passed, ${failed:-0} failed"
exit $rc
