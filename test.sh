#!/usr/bin/env bash
# Builds everything (the program, the base stand-in, the tests) and runs the tests under Xvfb.
set -e
root=$(cd "$(dirname "$0")" && pwd)
dotnet build -v q -nologo "$root/tests/ModPrinterUtility.Tests.vbproj"
runner=$(ls "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
rm -rf "${TMPDIR:-/tmp}/qman-tests"
export MONO_IOMAP=all
set +e
xvfb-run -a mono "$runner" "$root/tests/bin/Debug/net48/ModPrinterUtility.Tests.dll" -parallel none -noshadow "$@" | tee "${TMPDIR:-/tmp}/qman-tests.out"
status=${PIPESTATUS[0]}
grep -o 'Total: [0-9]*, Errors: [0-9]*, Failed: [0-9]*' "${TMPDIR:-/tmp}/qman-tests.out" | awk -F'[:,] *' '{print $2-$4-$6 " passed, " $4+$6 " failed"}'
exit $status
