#!/usr/bin/env bash
# Builds lorviTia and its tests, starts a throwaway PostgreSQL 15 cluster on 127.0.0.1 with a
# password role, runs the tests under Mono on a virtual screen, and stops the cluster at the end.
set -euo pipefail
cd "$(dirname "$0")/.."
PGBIN=/usr/lib/postgresql/15/bin
export LORVITIA_TEST_PORT=${LORVITIA_TEST_PORT:-54329}
export LORVITIA_TEST_USER=lorvitia LORVITIA_TEST_PASSWORD=lorvitia-test
work=$(mktemp -d)
# The saved connections go to the user's application-data folder: keep the tests' own apart.
export XDG_CONFIG_HOME=$work/config
# stubs/explorer.exe stands in for Windows Explorer and records each path it is given.
export PATH=$PWD/stubs:$PATH EXPLORER_LOG=$work/explorer.exe.log
as_pg() { if [ "$(id -u)" = 0 ]; then runuser -u postgres -- "$@"; else "$@"; fi; }
[ "$(id -u)" = 0 ] && chown postgres "$work"
echo "$LORVITIA_TEST_PASSWORD" > "$work/pw"
as_pg "$PGBIN/initdb" -D "$work/db" -U "$LORVITIA_TEST_USER" --pwfile="$work/pw" -A scram-sha-256 >/dev/null
as_pg "$PGBIN/pg_ctl" -D "$work/db" -l "$work/db.log" -w \
  -o "-p $LORVITIA_TEST_PORT -k $work -c listen_addresses=127.0.0.1" start >/dev/null
trap 'as_pg "$PGBIN/pg_ctl" -D "$work/db" -m fast stop >/dev/null; rm -rf "$work"' EXIT

dotnet build tests/lorviTia.Tests.vbproj -c Release -nologo -v q
packages=$(dotnet nuget locals global-packages -l | sed 's/^[^:]*: *//')
export MONO_IOMAP=all PGPASSWORD=$LORVITIA_TEST_PASSWORD
status=0
xvfb-run -a -s "-screen 0 1280x1024x24" mono "$packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe" \
  tests/bin/Release/net48/lorviTia.Tests.dll -noshadow -xml "$work/results.xml" "$@" || status=$?
# The closing line in the plain form: N passed, N failed.
if [ -f "$work/results.xml" ]; then
  line=$(grep -o '<assembly [^>]*>' "$work/results.xml" | head -n 1)
  count() { echo "$line" | sed -E "s/.* $1=\"([0-9]+)\".*/\1/"; }
  echo "tests: $(count passed) passed, $(( $(count failed) + $(count errors) )) failed"
fi
exit $status
