#!/usr/bin/env bash
# Installs what the module needs from Debian's packages, makes sure PostgreSQL runs with db/ and
# its seed loaded (afresh), and builds src/ and the tests. start.sh and test.sh run it first.
set -euo pipefail
cd "$(dirname "$0")/.."

missing=$(for p in mono-devel mono-fastcgi-server4 nginx-light; do
    dpkg-query -W -f '${Status}\n' "$p" 2>/dev/null | grep -q 'ok installed' || echo "$p"
done)
if [ -n "$missing" ]; then
    apt-get update -q
    DEBIAN_FRONTEND=noninteractive apt-get install -y -q $missing
fi

pg_ctlcluster 15 main status >/dev/null || pg_ctlcluster 15 main start
if ! su postgres -c "psql -tAc \"SELECT 1 FROM pg_roles WHERE rolname = 'shopaid'\"" | grep -q 1; then
    su postgres -c "psql -qc \"CREATE ROLE shopaid LOGIN PASSWORD 'shopaid'\" && createdb -O shopaid shopaid"
fi
PGPASSWORD=shopaid PGOPTIONS='-c client_min_messages=warning' \
    psql -h 127.0.0.1 -U shopaid -d shopaid -q -v ON_ERROR_STOP=1 -f db/schema.sql -f db/seed.sql

dotnet build tests -nologo -v q
