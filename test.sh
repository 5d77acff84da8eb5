#!/usr/bin/env bash
# Builds the program with its stand-ins and tests, then runs the tests under Mono and Xvfb.
set -euo pipefail
cd "$(dirname "$0")"
gcc -shared -fPIC -Wall -o stubs/FTD2XX/libFTD2XX.so stubs/FTD2XX/FTD2XX.c
dotnet build tests -nologo -v q
out=tests/bin/Debug/net48
status=0
MONO_IOMAP=all xvfb-run -a -s "-screen 0 1280x1024x24" \
  mono $out/xunit.console.exe $out/MFMSoftware.Tests.dll -noappdomain -parallel none | tee $out/result.txt || status=$?
sed -n 's/.*Total: \([0-9]*\), Errors: \([0-9]*\), Failed: \([0-9]*\), Skipped: \([0-9]*\).*/\1 \2 \3 \4/p' $out/result.txt |
  awk '{ print "tests: " $1 - $2 - $3 - $4 " passed, " $2 + $3 " failed, " $4 " skipped" }'
exit $status
