#!/usr/bin/env bash
# Builds the whole solution, then runs every test assembly under Mono with xunit's console runner.
# Ends with the line "N passed, N failed". Run under a display (xvfb-run -a) for the form tests.
set -u
cd "$(dirname "$0")"
dotnet build MiraRex.slnx -nologo -v:q -clp:ErrorsOnly || { echo "0 passed, 1 failed"; exit 1; }
runner=$(ls -d "${NUGET_PACKAGES:-$HOME/.nuget/packages}"/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe)
export MONO_IOMAP=all
# The tests get a home of their own: Mono's WinForms keeps the file dialogs' last folder in ~/.mono,
# and the option store its user settings under the home, so that no earlier run's state carries over.
home=$(mktemp -d)
mkdir -p test-results
passed=0; failed=0; rc=0
for dll in 0*/tests/bin/Debug/net48/*.Tests.dll; do
  name=$(basename "$dll" .dll)
  HOME="$home" timeout 1200 mono "$runner" "$dll" -noshadow -xml "test-results/$name.xml" > "test-results/$name.log" 2>&1 || rc=1
  cat "test-results/$name.log"
  read p f < <(python3 -c "import sys,xml.etree.ElementTree as E
t=E.parse(sys.argv[1]).getroot().findall('assembly')
print(sum(int(a.get('passed')) for a in t), sum(int(a.get('failed'))+int(a.get('errors',0)) for a in t))" "test-results/$name.xml" 2>/dev/null || echo "0 1")
  passed=$((passed + p)); failed=$((failed + f))
done
rm -rf "$home"
echo "$passed passed, $failed failed"
[ "$rc" = 0 ] && [ "$failed" = 0 ]
