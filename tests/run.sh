#!/usr/bin/env bash
# Builds everything and runs the tests under Mono and Xvfb, with HOME set to a new temporary
# folder (Mono's Documents folder). Ends with a line "N passed, N failed".
set -e
root=$(cd "$(dirname "$0")/.." && pwd)
cd "$root"
dotnet build tests/DrataRel.Tests.vbproj -c Release -v q -nologo
home=$(mktemp -d)
out="$home/results.xml"
runner=$(ls ~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
set +e
HOME="$home" MONO_IOMAP=all xvfb-run -a -s "-screen 0 1280x1024x24" \
  mono "$runner" tests/bin/Release/net48/DrataRel.Tests.dll -parallel none -noshadow -xml "$out" "$@"
code=$?
set -e
if [ -f "$out" ]; then
  passed=$(grep -o 'result="Pass"' "$out" | wc -l)
  failed=$(grep -o 'result="Fail"' "$out" | wc -l)
  echo "$passed passed, $failed failed"
fi
exit $code
