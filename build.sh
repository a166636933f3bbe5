#!/usr/bin/env bash
# ./build.sh        builds every part in Parts.slnx
# ./build.sh test   builds, then runs every test project under Mono; the last line reads "N passed, N failed"
set -euo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
dotnet build Parts.slnx -c Debug -nologo -v:q -clp:ErrorsOnly
[ "${1:-}" = test ] || exit 0
runner=~/.nuget/packages/xunit.runner.console/2.9.3/tools/net48/xunit.console.exe
out=$(mktemp -d)
status=0
for proj in $(grep -o 'tests/[^"]*proj' Parts.slnx); do
  dir=$(dirname "$proj"); name=$(basename "${proj%.*}")
  HOME=$(mktemp -d) timeout 1200 xvfb-run -a mono "$runner" "$dir/bin/Debug/net48/$name.dll" -noshadow -xml "$out/$name.xml" || status=1
done
python3 - "$out" <<'PY'
import glob, sys, xml.etree.ElementTree as ET
p = f = 0
for x in glob.glob(sys.argv[1] + '/*.xml'):
    for a in ET.parse(x).getroot().iter('assembly'):
        p += int(a.get('passed', 0)); f += int(a.get('failed', 0)) + int(a.get('errors', 0))
    for t in ET.parse(x).getroot().iter('test'):
        if t.get('result') == 'Fail':
            print('[FAIL]', t.get('name'), (t.findtext('failure/message') or '').strip()[:500], (t.findtext('failure/stack-trace') or '').strip()[:1500], sep='\n')
print(f'{p} passed, {f} failed')
PY
exit $status
