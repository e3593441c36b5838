#!/usr/bin/env bash
# Builds every project and runs all the tests (README). Prints "N passed, N failed" at the end.
set -uo pipefail
cd "$(dirname "$0")"
export MONO_IOMAP=all
rm -rf TestResults
dotnet build All.sln -nologo -v q -clp:ErrorsOnly || exit 1
dotnet test All.sln --no-build -nologo --logger trx --results-directory TestResults
rc=$?
python3 - <<'PY'
import glob, re
p = f = 0
for t in glob.glob('TestResults/*.trx'):
    s = open(t, encoding='utf-8').read()
    m = re.search(r'<Counters [^>]*', s)
    if m:
        c = dict(re.findall(r'(\w+)="(\d+)"', m.group(0)))
        p += int(c.get('passed', 0)); f += int(c.get('failed', 0)) + int(c.get('error', 0))
print(f"{p} passed, {f} failed")
PY
exit $rc
