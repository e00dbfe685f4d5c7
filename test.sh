#!/usr/bin/env bash
# Installs what a new machine lacks, builds, starts the database and the site (host/start.sh),
# then runs the tests.
set -e
cd "$(dirname "$0")"
bash host/start.sh
export ODBCINI="$PWD/db/odbc.ini"
dotnet test tests/WMSPDA.Tests
