#!/bin/bash
# Builds every part into bin/ (tests into tests/bin/): "bash build.sh", or "bash build.sh test"
# to build and then run all tests.
set -e
cd "$(dirname "$0")"
mkdir -p bin
install -D -m 755 stubs/opener/xdg-open bin/opener/xdg-open
bash stubs/native/build.sh "$PWD/bin"
dotnet build tests/Tests.vbproj -nologo -v:q -clp:ErrorsOnly
if [ -f example/Example.vbproj ]; then dotnet build example/Example.vbproj -nologo -v:q -clp:ErrorsOnly; fi
if [ "$1" = "test" ]; then
    RUNNER="$HOME/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe"
    RC=0
    MONO_IOMAP=all xvfb-run -a mono "$RUNNER" tests/bin/Tests.dll -noshadow -parallel none -xml tests/bin/results.xml || RC=$?
    python3 -c "import xml.etree.ElementTree as E; a = E.parse('tests/bin/results.xml').getroot().find('assembly'); print(a.get('passed'), 'passed,', a.get('failed'), 'failed')" || true
    exit $RC
fi
