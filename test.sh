#!/bin/bash
# Starts the site (start.sh), then builds and runs the VB tests (tests/Tests.vbproj) under mono; exits with their code.
set -e
cd "$(dirname "$0")"
bash start.sh
. ./settings.env
if [ ! -f tests/Tests.vbproj ]; then
    echo "tests/Tests.vbproj is missing: no tests to run" >&2
    exit 1
fi
dotnet build tests/Tests.vbproj -nologo -v q > .run/tests-build.log 2>&1 || { grep -E "error" .run/tests-build.log | sort -u | head -40; echo "build of tests failed" >&2; exit 1; }
export WEB_URL=http://127.0.0.1:$WEB_PORT/ MONO_IOMAP=all LANG=${LANG:-C.UTF-8}
set +e
mono tests/bin/Debug/net48/Tests.exe
rc=$?
echo "tests exit code $rc"
exit $rc
