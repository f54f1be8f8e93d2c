#!/bin/bash
# Builds every part into bin/ (tests into tests/bin/): "bash build.sh", or "bash build.sh test"
# to build and then run all tests.
set -e
cd "$(dirname "$0")"
mkdir -p bin
bash stubs/native/build.sh "$PWD/bin"
dotnet build tests/Tests.vbproj -nologo -v:q -clp:ErrorsOnly
[ -f example/Example.vbproj ] && dotnet build example/Example.vbproj -nologo -v:q -clp:ErrorsOnly
if [ "$1" = "test" ]; then
    RUNNER="$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
    MONO_IOMAP=all xvfb-run -a mono "$RUNNER" tests/bin/Tests.dll -noshadow -parallel none
fi
