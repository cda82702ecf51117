#!/usr/bin/env bash
# Builds CAMS, serves a copy of the site on loopback with a fresh test database, runs the tests
# (tests/CAMS.Tests) against it over HTTP, and stops the site. CAMS_TEST_PORT (8090) may be set.
set -euo pipefail
ROOT=$(cd "$(dirname "$0")/.." && pwd)
PORT=${CAMS_TEST_PORT:-8090}
DB=cams_test_$PORT
export CAMS_RUN=$ROOT/.run/test-$PORT
SITE=$CAMS_RUN/site

dotnet build "$ROOT/src/CAMS.vbproj" -nologo -v q
CAMS_RUN=$CAMS_RUN bash "$ROOT/scripts/stop.sh"
rm -rf "$SITE" "$CAMS_RUN/mail"; mkdir -p "$SITE" "$CAMS_RUN/mail"
tar -C "$ROOT/src" --exclude=./obj -cf - . | tar -C "$SITE" -xf -
sed -i -e "s|Database=[^;]*;|Database=$DB;|" -e "s|127.0.0.1:8080|127.0.0.1:$PORT|" \
  -e "s|pickupDirectoryLocation=\"[^\"]*\"|pickupDirectoryLocation=\"$CAMS_RUN/mail\"|" \
  -e 's|customErrors mode="RemoteOnly"|customErrors mode="On"|' "$SITE/web.config"  # errors shown as to a remote client
PGVER=$(ls /etc/postgresql | sort -n | tail -1)
pg_ctlcluster "$PGVER" main start 2>/dev/null || true
until su postgres -c "pg_isready -q"; do sleep 1; done
su postgres -c "dropdb --if-exists $DB"

trap 'bash "$ROOT/scripts/stop.sh"' EXIT
CAMS_SITE=$SITE CAMS_PORT=$PORT CAMS_NOBUILD=1 bash "$ROOT/scripts/start.sh"
export CAMS_URL=http://127.0.0.1:$PORT/CAMS/
export CAMS_TEST_CONN="Host=127.0.0.1;Database=$DB;Username=cams;Password=cams"
export CAMS_MAIL_DIR=$CAMS_RUN/mail
dotnet test "$ROOT/tests/CAMS.Tests/CAMS.Tests.vbproj" -nologo "$@"
