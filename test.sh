#!/usr/bin/env bash
# The one test command: restores and builds the whole solution, then runs every test project under Mono
# (xunit.runner.console 2.9.3) and ends with the line "N passed, N failed".
set -u
cd "$(dirname "$0")"
export MONO_IOMAP=all
if ! dotnet build CSVToPCDConverter.sln -nologo -clp:ErrorsOnly; then
    echo "build failed"
    echo "0 passed, 1 failed"
    exit 1
fi
packages=$(dotnet nuget locals global-packages -l | sed 's/^global-packages: //')
runner="$packages/xunit.runner.console/2.9.3/tools/net472/xunit.console.exe"
results=$(mktemp -d)
status=0
for dll in tests/*/bin/Debug/*.Tests.dll; do
    name=$(basename "$dll" .dll)
    mono "$runner" "$dll" -noappdomain -nologo -xml "$results/$name.xml" || status=1
done
read -r passed failed < <(python3 - "$results" <<'PY'
import glob, sys, xml.etree.ElementTree as ET
p = f = 0
for x in glob.glob(sys.argv[1] + '/*.xml'):
    for a in ET.parse(x).getroot().iter('assembly'):
        p += int(a.get('passed', 0)); f += int(a.get('failed', 0)) + int(a.get('errors', 0))
print(p, f)
PY
)
[ "$failed" = 0 ] && [ "$passed" -gt 0 ] || status=1
echo "$passed passed, $failed failed"
exit $status
