#!/usr/bin/env bash
# The build-and-test command: builds, makes a fresh database, starts the applications on free loopback
# ports (start.sh's own steps), runs the C# and the Visual Basic tests against them, and stops them.
set -u
cd "$(dirname "$0")"; ROOT=$PWD
./build.sh || exit 1
free() { python3 -c 'import socket; s=socket.socket(); s.bind(("127.0.0.1",0)); print(s.getsockname()[1])'; }
export RUN=$ROOT/run/test HTTP_PORT=$(free) SQL_PORT=$(free) FCGI_PORT=$(free)
NO_BUILD=1 ./start.sh --detach || { ./start.sh stop; exit 1; }
export CU_BASE_URL=http://127.0.0.1:$HTTP_PORT
export CU_DSN="Data Source=127.0.0.1,$SQL_PORT;Initial Catalog=cu;User ID=cu;Password=cu;Enlist=false"
export CU_RUN=$RUN MONO_IOMAP=all
passed=0; failed=0; rc=0
for t in tests/CSharp/CSharpTests.csproj tests/VB/VBTests.vbproj; do
  dotnet build $t -nologo -v:q > $RUN/logs/$(basename $t).build.log 2>&1 || { grep -E "error" $RUN/logs/$(basename $t).build.log | sort -u | head -30; rc=1; continue; }
  n=$(basename ${t%.*}); sed "s/127\.0\.0\.1,1433/127.0.0.1,$SQL_PORT/g; s|@RUN@|$RUN|g" tests/test.config > $(dirname $t)/bin/$n.dll.config
  cp $(dirname $t)/bin/$n.dll.config $(dirname $t)/bin/web.config
  out=$(dotnet test $t --no-build -nologo -v:q --logger "console;verbosity=minimal" 2>&1); r=$?
  echo "$out" | grep -vE '^\s+at |Stack Trace|^\[xUnit\.net' | tail -40   # a failed test's message, without its stack
  [ $r = 0 ] || rc=1
  p=$(echo "$out" | grep -oE 'Passed: +[0-9]+' | grep -oE '[0-9]+' | tail -1); f=$(echo "$out" | grep -oE 'Failed: +[0-9]+' | grep -oE '[0-9]+' | tail -1)
  passed=$((passed+${p:-0})); failed=$((failed+${f:-0}))
done
./start.sh stop
dotnet build-server shutdown >/dev/null 2>&1
echo "$passed passed, $failed failed"
[ $passed -gt 0 ] || rc=1
exit $rc
