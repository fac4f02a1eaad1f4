#!/usr/bin/env bash
# Runs start.sh (setup, then the site), the tests, and then checks that the page shows the seeded
# credit note: the store names, the numbered lines and the totals, and an error when the transfer
# is missing. Stops the site at the end.
set -euo pipefail
cd "$(dirname "$0")/.."
scripts/start.sh
trap 'scripts/start.sh stop' EXIT

dotnet test tests --no-build -nologo

page=$(curl -sf --retry 10 --retry-connrefused --retry-delay 2 -m 120 http://127.0.0.1:8080/ShowDraveTro.aspx)
for want in 'Head Office' 'Fennoren Fresh' '<span>1</span> <span>Tablets</span>' '<span>2</span> <span>Syrups</span>' \
    '<span>16.50</span> <span>326.00</span>' 'Issue To : Head Office' '<span>65.75</span> <span>85.00</span>'; do
    grep -qF "$want" <<<"$page" || { echo "page check failed: '$want' not shown"; exit 1; }
done
# With the transfer gone, the page shows why instead of an empty viewer.
export PGPASSWORD=shopaid
psql -h 127.0.0.1 -U shopaid -d shopaid -qc 'UPDATE TransferIn SET Number = 26'
page=$(curl -sf -m 120 http://127.0.0.1:8080/ShowDraveTro.aspx)
psql -h 127.0.0.1 -U shopaid -d shopaid -qc 'UPDATE TransferIn SET Number = 25'
grep -qF 'Error At: 4' <<<"$page" || { echo "page check failed: a missing transfer shows no error"; exit 1; }
echo "page check passed"
